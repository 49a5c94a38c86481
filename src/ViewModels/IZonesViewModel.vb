Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface IZonesViewModel
        Property IsSelected As Boolean
        ''' <summary>
        ''' Read-only collection bound to the view; zones are inserted and removed in place.
        ''' </summary>
        ReadOnly Property ZoneViewModels As System.Collections.ObjectModel.ObservableCollection(Of IZoneViewModel)

        ReadOnly Property InsertZoneCommand As Prism.Commands.DelegateCommand
        ReadOnly Property RemoveZoneCommand As Prism.Commands.DelegateCommand
        ''' <summary>
        ''' A WPF selector reports -1 here when no zone is selected.
        ''' </summary>
        Property SelectedIndex As Integer
    End Interface
End Namespace
