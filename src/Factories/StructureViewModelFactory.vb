' Produces a structure view model by resolving IStructureViewModel from the injected container,
' binding the given SRStructure to the constructor parameter named SRStructure. Renaming that
' parameter would stop the override applying.
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Buider
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class StructureViewModelFactory
        Implements IStructureViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateStructureViewModel(SRStructure As SRStructure) As IStructureViewModel Implements IStructureViewModelFactory.CreateStructureViewModel
            Return _Container.Resolve(Of IStructureViewModel)(New ParameterOverride("SRStructure", SRStructure))
        End Function
    End Class
End Namespace
