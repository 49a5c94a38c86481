Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' A structure of a case: the primary one, or one at the far end of a line. Index follows its
    ''' position in the case; IsPrimary follows the case's PrimaryStructureIndex.
    ''' </summary>
    Public Class SRStructure
        Inherits ModelBase

        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so Identification is usable before any
        ''' value is set.
        ''' </summary>
        Private _Identification As String = ""
        Private _Shape As Integer
        Private _Dimension1 As Double
        Private _Dimension2 As Double
        Private _Dimension3 As Double
        Private _Dimension4 As Double
        Private _LocationRelativeToSurroundings As Integer
        Private _Cd As Double

        Public Property Identification As String
            Get
                Return _Identification
            End Get
            Set(value As String)
                ' The property name goes to SetValue as a literal string, so renaming the property
                ' leaves that string unchanged unless it is edited too.
                SetValue(_Identification, value, "Identification")
            End Set
        End Property

        Public Property Shape As Integer
            Get
                Return _Shape
            End Get
            Set(value As Integer)
                SetValue(_Shape, value, "Shape")
            End Set
        End Property

        Public Property Dimension1 As Double
            Get
                Return _Dimension1
            End Get
            Set(value As Double)
                SetValue(_Dimension1, value, "Dimension1")
            End Set
        End Property

        Public Property Dimension2 As Double
            Get
                Return _Dimension2
            End Get
            Set(value As Double)
                SetValue(_Dimension2, value, "Dimension2")
            End Set
        End Property

        Public Property Dimension3 As Double
            Get
                Return _Dimension3
            End Get
            Set(value As Double)
                SetValue(_Dimension3, value, "Dimension3")
            End Set
        End Property

        Public Property Dimension4 As Double
            Get
                Return _Dimension4
            End Get
            Set(value As Double)
                SetValue(_Dimension4, value, "Dimension4")
            End Set
        End Property

        Public Property LocationRelativeToSurroundings As Integer
            Get
                Return _LocationRelativeToSurroundings
            End Get
            Set(value As Integer)
                SetValue(_LocationRelativeToSurroundings, value, "LocationRelativeToSurroundings")
            End Set
        End Property

        Public Property Cd As Double
            Get
                Return _Cd
            End Get
            Set(value As Double)
                SetValue(_Cd, value, "Cd")
            End Set
        End Property

        ''' <summary>
        ''' Kept out of XML, so the structure does not write its owning case. After reading it is
        ''' Nothing until assigned, and Index, StructureNo and IsPrimary all read it.
        ''' </summary>
        <XmlIgnore>
        Public Property SRCase As SRCase

        Public ReadOnly Property Index As Integer
            Get
                ' A structure with no case reports -1. IndexOf also yields -1 when the case's
                ' Structures does not hold this instance.
                If SRCase Is Nothing Then Return -1
                ' The position is looked up on every read, so removing an earlier structure shifts
                ' this one down: the third of three has index 2, and after the first is removed it
                ' has index 1.
                Return SRCase.Structures.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property StructureNo As Integer
            Get
                ' One-based number: index 2 gives 3, and a detached structure (index -1) gives 0.
                Return Index + 1
            End Get
        End Property

        Public ReadOnly Property IsPrimary As Boolean
            Get
                ' The Index >= 0 test stops a detached structure (-1) from matching a
                ' PrimaryStructureIndex of -1. With PrimaryStructureIndex 0, only the first
                ' structure in the list is primary.
                Return SRCase IsNot Nothing AndAlso Index >= 0 AndAlso Index = SRCase.PrimaryStructureIndex
            End Get
        End Property

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' Forwards ModelBase change notifications to the owning case through ChildChanged; a
            ' structure with no case reports nothing.
            If SRCase IsNot Nothing Then SRCase.ChildChanged()
        End Sub

    End Class
End Namespace
