' Bundles one case model, an undo service and seven section view models into a single case view
' model exposed through ICaseViewModel. Setting IsActive passes the same state on to every section
' through ActivationHelper. The selected tab index is stored through the base SetPropertyValue
' together with the undo service. The standard number is read through the case's project and falls
' back to 0 when it cannot be read.
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Helpers
Imports StrikeRisk.Infrastructure.Services
Imports MonitoredUndo
Imports Prism.Interactivity.InteractionRequest
Imports Prism

Namespace ViewModels

    Public Class CaseViewModel
        Inherits ViewModelBase
        Implements ICaseViewModel
        Implements ISupportsUndo

        'Readonly Properties 
        Private ReadOnly _SRCase As SRCase
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _GeneralViewModel As IGeneralViewModel
        Private ReadOnly _EnvironmentViewModel As IEnvironmentViewModel
        Private ReadOnly _StructuresViewModel As IStructuresViewModel
        Private ReadOnly _LinesViewModel As ILinesViewModel
        Private ReadOnly _ZonesViewModel As IZonesViewModel
        Private ReadOnly _ProtectionViewModel As IProtectionViewModel
        Private ReadOnly _FinancialViewModel As IFinancialViewModel

        'Standard properties 
        Private _SelectedTabIndex As Integer

        'Properties 
        Public Property SelectedTabIndex As Integer Implements ICaseViewModel.SelectedTabIndex
            Get
                Return _SelectedTabIndex
            End Get
            Set(ByVal value As Integer)
                ' SetPropertyValue receives the field, the property expression and the undo
                ' service. Change notification is raised here only when it returns True.
                If SetPropertyValue(_SelectedTabIndex, value, Function() SelectedTabIndex, _UndoService, False) Then
                    RaisePropertyChanged(Function() SelectedTabIndex)
                End If
            End Set
        End Property

        Public ReadOnly Property SRCase As SRCase Implements ICaseViewModel.SRCase
            Get
                Return _SRCase
            End Get
        End Property

        Public ReadOnly Property GeneralViewModel As IGeneralViewModel Implements ICaseViewModel.GeneralViewModel
            Get
                Return _GeneralViewModel
            End Get
        End Property

        Public ReadOnly Property EnvironmentViewModel As IEnvironmentViewModel Implements ICaseViewModel.EnvironmentViewModel
            Get
                Return _EnvironmentViewModel
            End Get
        End Property

        Public ReadOnly Property StructuresViewModel As IStructuresViewModel Implements ICaseViewModel.StructuresViewModel
            Get
                Return _StructuresViewModel
            End Get
        End Property

        Public ReadOnly Property LinesViewModel As ILinesViewModel Implements ICaseViewModel.LinesViewModel
            Get
                Return _LinesViewModel
            End Get
        End Property

        Public ReadOnly Property ProtectionViewModel As IProtectionViewModel Implements ICaseViewModel.ProtectionViewModel
            Get
                Return _ProtectionViewModel
            End Get
        End Property

        Public ReadOnly Property ZonesViewModel As IZonesViewModel Implements ICaseViewModel.ZonesViewModel
            Get
                Return _ZonesViewModel
            End Get
        End Property

        Public ReadOnly Property FinancialViewModel As IFinancialViewModel Implements ICaseViewModel.FinancialViewModel
            Get
                Return _FinancialViewModel
            End Get
        End Property

        'Constructor 
        Public Sub New(SRCase As SRCase,
                   UndoService As IUndoService,
                   GeneralViewModel As IGeneralViewModel,
                   EnvironmentViewModel As IEnvironmentViewModel,
                   StructuresViewModel As IStructuresViewModel,
                   LinesViewModel As ILinesViewModel,
                   ZonesViewModel As IZonesViewModel,
                   ProtectionViewModel As IProtectionViewModel,
                   FinancialViewModel As IFinancialViewModel)

            ' Every reference is stored as given, with no Nothing checks, and the IsActive setter
            ' later passes each section to ActivationHelper.
            _SRCase = SRCase
            _UndoService = UndoService
            _GeneralViewModel = GeneralViewModel
            _EnvironmentViewModel = EnvironmentViewModel
            _StructuresViewModel = StructuresViewModel
            _LinesViewModel = LinesViewModel
            _ZonesViewModel = ZonesViewModel
            _ProtectionViewModel = ProtectionViewModel
            _FinancialViewModel = FinancialViewModel

        End Sub

        ''' <summary>
        ''' MonitoredUndo groups the changes tracked through this view model under the returned
        ''' object. Any view models returning the same service token therefore share one undo root.
        ''' </summary>
        Public Function GetUndoRoot() As Object Implements MonitoredUndo.ISupportsUndo.GetUndoRoot
            Return Me._UndoService.UndoToken
        End Function

        Public Overrides Property IsActive() As Boolean
            Get
                Return MyBase.IsActive
            End Get
            'When active status set, also update the active status of the sub-viewmodels
            Set(value As Boolean)
                ' The base flag is set first, then the seven sections receive the same value in a
                ' fixed order.
                MyBase.IsActive = value
                ActivationHelper.UpdateActivationStatus(_GeneralViewModel, value)
                ActivationHelper.UpdateActivationStatus(_EnvironmentViewModel, value)
                ActivationHelper.UpdateActivationStatus(_StructuresViewModel, value)
                ActivationHelper.UpdateActivationStatus(_LinesViewModel, value)
                ActivationHelper.UpdateActivationStatus(_ZonesViewModel, value)
                ActivationHelper.UpdateActivationStatus(_ProtectionViewModel, value)
                ActivationHelper.UpdateActivationStatus(_FinancialViewModel, value)
            End Set
        End Property

        Public Property IsSelected As Boolean Implements ICaseViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                ' Notification is raised only on a real change, so re-applying the current
                ' selection stays silent.
                If value <> _IsSelected Then
                    _IsSelected = value
                    RaisePropertyChanged(Function() IsSelected)
                End If
            End Set
        End Property
        Private _IsSelected As Boolean

        Public ReadOnly Property Standard As Integer Implements ICaseViewModel.Standard
            Get
                Try
                    ' A case without a project throws on this line, and the catch turns that into
                    ' 0 too. As a result, 0 covers a missing case, a missing project or any other
                    ' error.
                    If Not IsNothing(SRCase) Then Return SRCase.SRProject.Standard
                    Return 0
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

    End Class

End Namespace
