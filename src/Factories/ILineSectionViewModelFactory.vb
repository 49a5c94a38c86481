' Contract for wrapping an SRLineSection model in a line section view model.
Namespace Factories
Public Interface ILineSectionViewModelFactory
	Function CreateLineSectionViewModel(ByVal SRLineSection As BusinessObjects.Models.SRLineSection) As ViewModels.ILineSectionViewModel
End Interface
End Namespace
