' Produces a line section view model by resolving ILineSectionViewModel from the injected Unity
' container, with the given SRLineSection bound to the constructor parameter of that exact name.
' Renaming that parameter would stop the override applying.
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.BusinessObjects.Models
Imports Unity, Unity.Resolution

Namespace Factories
    Public Class LineSectionViewModelFactory
        Implements ILineSectionViewModelFactory

        Private ReadOnly _Container As IUnityContainer

        Public Sub New(Container As IUnityContainer)
            _Container = Container
        End Sub

        Public Function CreateLineSectionViewModel(SRLineSection As SRLineSection) As ILineSectionViewModel Implements ILineSectionViewModelFactory.CreateLineSectionViewModel
            Return _Container.Resolve(Of ILineSectionViewModel)(New ParameterOverride("SRLineSection", SRLineSection))
        End Function
    End Class
End Namespace
