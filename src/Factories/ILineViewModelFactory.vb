' Contract for wrapping an SRLine model in a line view model.
Namespace Factories
Public Interface ILineViewModelFactory
	Function CreateLineViewModel(ByVal SRLine As BusinessObjects.Models.SRLine) As ViewModels.ILineViewModel
End Interface
End Namespace
