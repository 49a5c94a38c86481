Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' One section of a line, with its own routing, length, height and transformer.
    ''' </summary>
    Public Class SRLineSection
        Inherits ModelBase

        ''' <summary>
        ''' Plain stored values. Each setter goes through SetValue, and the OnValueChanged override
        ''' only forwards the change to the case.
        ''' </summary>
        Private _Identification As String = ""
        Private _TypeOfServiceToTheStructure As Integer
        Private _Ca As Double
        Private _PresenceOfTransformer As Integer
        Private _Ct As Double
        Private _LengthOfLine As Double
        Private _HeightOfLine As Double

        Public Property Identification As String
            Get
                Return _Identification
            End Get
            Set(value As String)
                SetValue(_Identification, value, "Identification")
            End Set
        End Property

        Public Property TypeOfServiceToTheStructure As Integer
            Get
                Return _TypeOfServiceToTheStructure
            End Get
            Set(value As Integer)
                SetValue(_TypeOfServiceToTheStructure, value, "TypeOfServiceToTheStructure")
            End Set
        End Property

        Public Property Ca As Double
            Get
                Return _Ca
            End Get
            Set(value As Double)
                SetValue(_Ca, value, "Ca")
            End Set
        End Property

        Public Property PresenceOfTransformer As Integer
            Get
                Return _PresenceOfTransformer
            End Get
            Set(value As Integer)
                SetValue(_PresenceOfTransformer, value, "PresenceOfTransformer")
            End Set
        End Property

        Public Property Ct As Double
            Get
                Return _Ct
            End Get
            Set(value As Double)
                SetValue(_Ct, value, "Ct")
            End Set
        End Property

        Public Property LengthOfLine As Double
            Get
                Return _LengthOfLine
            End Get
            Set(value As Double)
                SetValue(_LengthOfLine, value, "LengthOfLine")
            End Set
        End Property

        Public Property HeightOfLine As Double
            Get
                Return _HeightOfLine
            End Get
            Set(value As Double)
                SetValue(_HeightOfLine, value, "HeightOfLine")
            End Set
        End Property

        ''' <summary>
        ''' Not written to XML. The owning line's collection handler sets it each time that line's
        ''' LineSections changes.
        ''' </summary>
        <XmlIgnore>
        Public Property SRLine As SRLine

        ''' <summary>
        ''' Reached through the line, so it is Nothing when either the line or the line's case is
        ''' missing.
        ''' </summary>
        Public ReadOnly Property SRCase As SRCase
            Get
                If SRLine Is Nothing Then Return Nothing
                Return SRLine.SRCase
            End Get
        End Property

        Public ReadOnly Property SectionNo As Integer
            Get
                If SRLine Is Nothing Then Return 0
                ' The number is 1-based, so the first section gives 1. A section that the line
                ' does not contain gets IndexOf -1, which gives 0.
                Return SRLine.LineSections.IndexOf(Me) + 1
            End Get
        End Property

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' A section that is not yet attached to a line and case only stores its value.
            ' Otherwise any change is reported to the case through the line.
            If SRCase IsNot Nothing Then SRCase.ChildChanged()
        End Sub

    End Class
End Namespace
