' Contract for wrapping an SRZone in a protection zone view model.
Namespace Factories
Public Interface IProtectionZoneViewModelFactory
	Function CreateProtectionZoneViewModel(ByVal SRZone As BusinessObjects.Models.SRZone) As ViewModels.IProtectionZoneViewModel
End Interface
End Namespace
