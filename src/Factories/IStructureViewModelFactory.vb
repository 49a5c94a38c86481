' Contract for wrapping an SRStructure model in a structure view model.
Namespace Factories
Public Interface IStructureViewModelFactory
	Function CreateStructureViewModel(ByVal SRStructure As BusinessObjects.Models.SRStructure) As ViewModels.IStructureViewModel
End Interface
End Namespace
