' Produces a line view model by resolving ILineViewModel from the injected container, binding the
' given SRLine to the constructor parameter named SRLine. Unlike the case factory, it creates no
' child container.
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Buider
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class LineViewModelFactory
        Implements ILineViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateLineViewModel(SRLine As SRLine) As ILineViewModel Implements ILineViewModelFactory.CreateLineViewModel
            Return _Container.Resolve(Of ILineViewModel)(New ParameterOverride("SRLine", SRLine))
        End Function
    End Class
End Namespace
