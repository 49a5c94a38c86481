Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' What the loss calculator was given for one loss value of a zone: persons in the zone (Np),
    ''' persons in the structure (Nt) and hours present per year (Tp).
    ''' </summary>
    Public Class SRLoss
        Inherits ModelBase

        Private _Np As Integer
        Private _Nt As Integer
        Private _Tp As Double

        Public Property Np As Integer
            Get
                Return _Np
            End Get
            Set(value As Integer)
                SetValue(_Np, value, "Np")
            End Set
        End Property

        Public Property Nt As Integer
            Get
                Return _Nt
            End Get
            Set(value As Integer)
                SetValue(_Nt, value, "Nt")
            End Set
        End Property

        Public Property Tp As Double
            Get
                Return _Tp
            End Get
            Set(value As Double)
                SetValue(_Tp, value, "Tp")
            End Set
        End Property

        Private Sub SetValue(Of T)(ByRef field As T, value As T, propertyName As String)
            If Equals(field, value) Then Return
            field = value
            RaisePropertyChanged(propertyName)
        End Sub

    End Class
End Namespace
