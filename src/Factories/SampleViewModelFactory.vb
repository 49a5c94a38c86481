' Produces a sample view model by resolving ISampleViewModel from the injected container, with the
' sampleFile string bound by name to the matching constructor parameter.
Imports StrikeRisk.Modules.Core.ViewModels
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class SampleViewModelFactory
        Implements ISampleViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateSampleViewModel(sampleFile As String) As ISampleViewModel Implements ISampleViewModelFactory.CreateSampleViewModel
            Return _Container.Resolve(Of ISampleViewModel)(New ParameterOverride("sampleFile", sampleFile))
        End Function
    End Class
End Namespace
