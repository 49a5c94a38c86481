' Contract for turning an SRCase model into a case view model.
Namespace Factories
Public Interface ICaseViewModelFactory
	Function CreateCaseViewModel(ByVal SRCase As BusinessObjects.Models.SRCase) As ViewModels.ICaseViewModel
End Interface
End Namespace
