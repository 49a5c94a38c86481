' Produces a case view model by resolving ICaseViewModel with the given SRCase bound to the
' constructor parameter named SRCase. Each call resolves from a new child container, not the
' injected one.
Imports Unity, Unity.Resolution
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Buider

Namespace Factories
    Public Class CaseViewModelFactory
        Implements ICaseViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateCaseViewModel(SRCase As SRCase) As ICaseViewModel Implements ICaseViewModelFactory.CreateCaseViewModel
            Dim resolverOverrides = New List(Of ResolverOverride)()
            resolverOverrides.Add(New ParameterOverride("SRCase", SRCase))

            ' The override matches by parameter name, so renaming that constructor parameter stops
            ' the case being passed in.
            Return _Container.CreateChildContainer().Resolve(Of ICaseViewModel)(resolverOverrides.ToArray())
        End Function
    End Class
End Namespace
