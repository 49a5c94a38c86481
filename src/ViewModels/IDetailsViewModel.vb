' Read-only contract for a details view: a DataTable of results, four tolerable Double values, two
' colour strings and an Integer Standard code.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface IDetailsViewModel

        ReadOnly Property DetailsDataTable As DataTable
        ReadOnly Property R1Tolerable As Double
        ReadOnly Property R2Tolerable As Double
        ReadOnly Property R3Tolerable As Double
        ReadOnly Property R4Tolerable As Double

        ReadOnly Property TolerableRiskColour As String
        ReadOnly Property ExcessiveRiskColour As String

        ''' <summary>
        ''' ValuesUpdated carries no arguments, so a handler has to re-read every property it shows.
        ''' </summary>
        Event ValuesUpdated()

        ReadOnly Property Standard As Integer

    End Interface
End Namespace
