Namespace Global.StrikeRisk.DAL
    ''' <summary>
    ''' Gives the lookup tables of a standard (SR_STANDARD value) by name.
    ''' </summary>
    Public Interface ISRDataRepository
        ''' <summary>
        ''' The named table of the standard, or Nothing where the standard has no such table.
        ''' </summary>
        Function GetSRTable(Standard As Integer, Name As String) As SRTable

        ''' <summary>
        ''' The Value of the row at Index in the named table of the standard.
        ''' </summary>
        Function GetValueFromIndex(Standard As Integer, Name As String, Index As Integer) As Double
    End Interface
End Namespace
