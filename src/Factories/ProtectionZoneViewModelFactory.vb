' Produces a protection zone view model by resolving IProtectionZoneViewModel from the injected
' container, binding the given SRZone to the constructor parameter named SRZone. The override
' applies only while that name matches.
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class ProtectionZoneViewModelFactory
        Implements IProtectionZoneViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateProtectionZoneViewModel(SRZone As SRZone) As IProtectionZoneViewModel Implements IProtectionZoneViewModelFactory.CreateProtectionZoneViewModel
            Return _Container.Resolve(Of IProtectionZoneViewModel)(New ParameterOverride("SRZone", SRZone))
        End Function
    End Class
End Namespace
