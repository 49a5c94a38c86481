Namespace Global.StrikeRisk.DAL.Services
    ''' <summary>
    ''' Reads the lookup tables of every standard from SRTables.xml, embedded in this assembly.
    ''' A table element lists the standards it serves; each row's Index is its position. One
    ''' SRTable instance is kept per table, so the rows that a view lists and selects are the same
    ''' objects on every call.
    ''' </summary>
    Public Class SRDataRepository
        Implements ISRDataRepository

        Private ReadOnly _Tables As New Dictionary(Of String, SRTable)

        Public Sub New()
            Using stream = GetType(SRDataRepository).Assembly.GetManifestResourceStream("StrikeRisk.DAL.SRTables.xml")
                Dim document = System.Xml.Linq.XDocument.Load(stream)
                For Each tableElement In document.<SRTables>.<Table>
                    Dim table As New SRTable
                    For Each rowElement In tableElement.<Row>
                        table.SRTableRows.Add(New SRTableRow(table.SRTableRows.Count,
                                                             Double.Parse(rowElement.@Value, Globalization.CultureInfo.InvariantCulture),
                                                             rowElement.@UserSpecified = "true",
                                                             rowElement.@Caption))
                    Next
                    For Each standardText As String In tableElement.@Standards.Split(" "c)
                        _Tables.Add(Key(CInt(standardText), tableElement.@Name), table)
                    Next
                Next
            End Using
        End Sub

        Public Function GetSRTable(Standard As Integer, Name As String) As SRTable Implements ISRDataRepository.GetSRTable
            Dim table As SRTable = Nothing
            _Tables.TryGetValue(Key(Standard, Name), table)
            Return table
        End Function

        Public Function GetValueFromIndex(Standard As Integer, Name As String, Index As Integer) As Double Implements ISRDataRepository.GetValueFromIndex
            Dim table = GetSRTable(Standard, Name)
            Dim row = If(table Is Nothing, Nothing, table.GetRowFromIndex(Index))
            If row Is Nothing Then
                Throw New ArgumentOutOfRangeException(NameOf(Index), Index, "Table " & Name & " of standard " & Standard & " has no such row.")
            End If
            Return row.Value
        End Function

        Private Shared Function Key(Standard As Integer, Name As String) As String
            Return Standard & "/" & Name
        End Function

    End Class
End Namespace
