' Contract for building a sample view model from the string sampleFile.
Namespace Factories
Public Interface ISampleViewModelFactory
	Function CreateSampleViewModel(ByVal sampleFile As String) As ViewModels.ISampleViewModel
End Interface
End Namespace
