' Protection settings for a case: a collection of protection-zone view-models with a settable
' SelectedIndex, plus the lightning protection system as a read-only SRTable with a settable
' SRTableRow, a settable PB and a settable CostOfLPS.
Imports StrikeRisk.BusinessObjects.Models
Namespace ViewModels
    Public Interface IProtectionViewModel
        Property IsSelected As Boolean
        ReadOnly Property ProtectionZoneViewModels As ObjectModel.ObservableCollection(Of IProtectionZoneViewModel)
        Property SelectedIndex As Integer

        ReadOnly Property Standard As Integer
        Property CostOfLPS As Double
        ReadOnly Property LightningProtectionSystemTable As SRTable
        Property LightningProtectionSystemSelectedItem As SRTableRow
        Property PB As Double

        ReadOnly Property ConsiderR4 As Boolean

    End Interface
End Namespace
