Imports System.Collections.ObjectModel

Namespace Global.StrikeRisk.DAL
    ''' <summary>
    ''' One lookup table of a standard. A row's Index is its position in SRTableRows.
    ''' </summary>
    Public Class SRTable

        Private ReadOnly _SRTableRows As New ObservableCollection(Of SRTableRow)

        Public ReadOnly Property SRTableRows As ObservableCollection(Of SRTableRow)
            Get
                Return _SRTableRows
            End Get
        End Property

        ''' <summary>
        ''' The row whose Index is given, or Nothing when the table has no such row.
        ''' </summary>
        Public Function GetRowFromIndex(Index As Integer) As SRTableRow
            Return _SRTableRows.FirstOrDefault(Function(r) r.Index = Index)
        End Function

    End Class
End Namespace
