Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Buider
Imports Unity, Unity.Resolution

Namespace Factories
    ''' <summary>
    ''' Builds zone view models by having the injected Unity container resolve IZoneViewModel,
    ''' passing the given zone as a constructor parameter override so the result is bound to that
    ''' zone.
    ''' </summary>
    Public Class ZoneViewModelFactory
        Implements IZoneViewModelFactory

        ''' <summary>
        ''' Kept for every create call, so IZoneViewModel must be registered before
        ''' CreateZoneViewModel runs.
        ''' </summary>
        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        ''' <summary>
        ''' Whether each call returns a fresh instance depends on how IZoneViewModel is registered.
        ''' </summary>
        Public Function CreateZoneViewModel(SRZone As SRZone) As IZoneViewModel Implements IZoneViewModelFactory.CreateZoneViewModel
            ' "SRZone" must match the IZoneViewModel constructor parameter name, or the override
            ' is not applied.
            Return _Container.Resolve(Of IZoneViewModel)(New ParameterOverride("SRZone", SRZone))
        End Function
    End Class
End Namespace
