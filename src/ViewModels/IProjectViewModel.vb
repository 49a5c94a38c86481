' Project-level view: an observable collection of case view-models with a settable SelectedIndex,
' the read-only SRProject and SelectedCase models, and a Prism IRegionManager exposed as
' ScopedRegionManager.
Imports StrikeRisk.BusinessObjects.Models
Imports Prism.Regions

Namespace ViewModels
    Public Interface IProjectViewModel
        ReadOnly Property CaseViewModels As ObjectModel.ObservableCollection(Of ICaseViewModel)
        Property SelectedIndex As Integer

        ReadOnly Property SRProject As SRProject
        ReadOnly Property SelectedCase As SRCase
        ReadOnly Property ScopedRegionManager As Prism.Regions.IRegionManager

    End Interface
End Namespace
