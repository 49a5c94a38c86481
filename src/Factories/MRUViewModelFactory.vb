' Produces an MRU view model by resolving IMRUViewModel, with the supplied string bound by name to
' the constructor parameter named MRU.
Imports StrikeRisk.Modules.Core.ViewModels
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class MRUViewModelFactory
        Implements IMRUViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateMRUViewModel(MRU As String) As IMRUViewModel Implements IMRUViewModelFactory.CreateMRUViewModel
            Return _Container.Resolve(Of IMRUViewModel)(New ParameterOverride("MRU", MRU))
        End Function
    End Class
End Namespace
