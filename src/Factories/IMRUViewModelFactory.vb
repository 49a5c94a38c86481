' Contract for building an MRU view model from one string.
Namespace Factories
Public Interface IMRUViewModelFactory
	Function CreateMRUViewModel(ByVal MRU As String) As ViewModels.IMRUViewModel
End Interface
End Namespace
