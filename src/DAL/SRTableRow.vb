Namespace Global.StrikeRisk.DAL
    ''' <summary>
    ''' One row of a lookup table: its position, the coefficient it stands for and the caption the
    ''' screens list. A UserSpecified row leaves the model's own value in place when a project is
    ''' cleaned.
    ''' </summary>
    Public Class SRTableRow

        Private _Index As Integer
        Private _Value As Double
        Private _UserSpecified As Boolean
        Private _Caption As String

        Public Sub New(Index As Integer, Value As Double, UserSpecified As Boolean, Caption As String)
            _Index = Index
            _Value = Value
            _UserSpecified = UserSpecified
            _Caption = Caption
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return _Index
            End Get
        End Property

        Public ReadOnly Property Value As Double
            Get
                Return _Value
            End Get
        End Property

        Public ReadOnly Property UserSpecified As Boolean
            Get
                Return _UserSpecified
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return _Caption
            End Get
        End Property

    End Class
End Namespace
