' Contract for wrapping an SRZone in a zone view model.
Namespace Factories
Public Interface IZoneViewModelFactory
	Function CreateZoneViewModel(ByVal SRZone As BusinessObjects.Models.SRZone) As ViewModels.IZoneViewModel
End Interface
End Namespace
