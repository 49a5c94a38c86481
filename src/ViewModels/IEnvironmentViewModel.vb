' Environment inputs for a case: four settable Double values and two table-backed choices, each
' read-only SRTable paired by name with a settable SRTableRow selection.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface IEnvironmentViewModel


        Property FlashDensity As Double
        Property IsSelected As Boolean
        Property Rho As Double
        Property Ng As Double
        Property CE As Double

        ''' <summary>
        ''' FlashDensityIncrement can only be read here; no member of this interface sets it.
        ''' </summary>
        ReadOnly Property FlashDensityIncrement As Double
        ReadOnly Property Standard As Integer

        ReadOnly Property ServiceLineDensityTable As SRTable
        Property ServiceLineDensitySelectedItem As SRTableRow
        ReadOnly Property FlashDensityInputModeTable As SRTable
        Property FlashDensityInputModeSelectedItem As SRTableRow

    End Interface
End Namespace
