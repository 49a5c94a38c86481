' Presents the lines of one SRCase as a collection of line view models and offers insert and
' remove commands for them. The commands change only the case's Lines collection.
' Lines_CollectionChanged then adds or removes the matching view model at the same position and
' reports the change to the undo service inside a batch, which keeps the two lists index-aligned.
' Both commands are registered with the global commands on construction and unregistered when a
' project-close event arrives. The line at SelectedIndex is marked active only while this view
' model is both active and selected.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Interfaces
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Resources
Imports StrikeRisk.Resources.Enums
Imports Prism.Commands
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Helpers
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.EventMessages
Imports Prism.Events
Imports Prism.Mvvm
Imports System.Collections.ObjectModel
Imports StrikeRisk.DAL
Imports System.Collections.Specialized
Imports MonitoredUndo

Namespace ViewModels

Public Class LinesViewModel

    Inherits ViewModelBase
    Implements ILinesViewModel
    Implements ISupportsUndo

#Region "Private Member Declarations"

    Private ReadOnly _SRCase As SRCase
    Private ReadOnly _LineViewModelFactory As ILineViewModelFactory
    Private ReadOnly _UndoService As IUndoService
    Private ReadOnly _StructuresViewModel As IStructuresViewModel
    Private ReadOnly _GlobalCommands As IGlobalCommands
    Private ReadOnly _ModelFactory As IModelFactory
    Private ReadOnly _ResourceManagerService As IResourceManagerService
    Private ReadOnly _EventAggregator As IEventAggregator
    Private ReadOnly _SRDataRepository As ISRDataRepository

#End Region

#Region "Public Constructors"

    ''' <summary>
    ''' View models are built from the existing lines before the CollectionChanged handler is
    ''' attached, so those lines are not wrapped twice.
    ''' </summary>
    Public Sub New(ByVal SRCase As SRCase,
                   ByVal LineViewModelFactory As ILineViewModelFactory,
                   ByVal UndoService As IUndoService,
                   ByVal StructuresViewModel As IStructuresViewModel,
                   ByVal GlobalCommands As IGlobalCommands,
                   ByVal ModelFactory As IModelFactory,
                   ByVal ResourceManagerService As IResourceManagerService,
                   ByVal EventAggregator As IEventAggregator,
                   ByVal SRDataRepository As ISRDataRepository)

        _SRCase = SRCase
        _LineViewModelFactory = LineViewModelFactory
        _UndoService = UndoService
        _StructuresViewModel = StructuresViewModel
        _GlobalCommands = GlobalCommands
        _ModelFactory = ModelFactory
        _ResourceManagerService = ResourceManagerService
        _EventAggregator = EventAggregator
        _SRDataRepository = SRDataRepository

        RegisterCommands()
        InitLineViewModels()
        AddEventHandlers()
        SubscribeToProjectCloseEvent()

    End Sub

#End Region

#Region "ILinesViewModel Implementation"

    Public ReadOnly Property LineViewModels As ObservableCollection(Of ILineViewModel) Implements ILinesViewModel.LineViewModels
        Get
            Return _LineViewModels
        End Get
    End Property

    Public ReadOnly Property InsertLineCommand As DelegateCommand Implements ILinesViewModel.InsertLineCommand
        Get
            Return _InsertLineCommand
        End Get
    End Property

    Public ReadOnly Property RemoveLineCommand As DelegateCommand Implements ILinesViewModel.RemoveLineCommand
        Get
            Return _RemoveLineCommand
        End Get
    End Property

    Public Property IsSelected As Boolean Implements ILinesViewModel.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' Unlike SelectedIndex, this setter notifies on every assignment. It also re-evaluates
            ' the selected line's activation and both commands' CanExecute, since all of them
            ' depend on IsSelected.
            _IsSelected = value
            RaisePropertyChanged("IsSelected")
            TryUpdateSelectedLineActivationStatus(_SelectedIndex, IsActive And IsSelected)
            _InsertLineCommand.RaiseCanExecuteChanged()
            _RemoveLineCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property SelectedIndex As Integer Implements ILinesViewModel.SelectedIndex
        Get
            Return _SelectedIndex
        End Get
        Set(value As Integer)
            If _SelectedIndex <> value Then
                _UndoService.OnChanging(Me, "SelectedIndex", _SelectedIndex, value)
                TryUpdateSelectedLineActivationStatus(_SelectedIndex, False)
                _SelectedIndex = value
                TryUpdateSelectedLineActivationStatus(_SelectedIndex, IsActive And IsSelected)
                RaisePropertyChanged("SelectedIndex")

            End If

        End Set
    End Property

    Public Sub InsertLineCommandDelegate()
        ' Only the model collection changes here; Lines_CollectionChanged creates the view model
        ' and reports the change to the undo service.
        Dim NewLine As SRLine = CreateNewline()
        _SRCase.Lines.Add(NewLine)
    End Sub

    Public Function CanInsertLineCommandDelegate() As Boolean
        Return IsSelected
    End Function

    Public Sub RemoveLineCommandDelegate()
        ' An out-of-range index, such as -1 with nothing selected, makes RemoveAt throw; the
        ' exception is swallowed and nothing is removed.
        Try
            _SRCase.Lines.RemoveAt(SelectedIndex)
        Catch ex As Exception

        End Try
    End Sub

    Public Function CanRemoveLineCommandDelegate() As Boolean
        ' Enabled only when at least one line exists and this view model is selected.
        Return LineViewModels.Count > 0 And IsSelected
    End Function

#End Region

#Region "Properties and Methods"

    Private ReadOnly Property Standard As SR_STANDARD
        Get
            Try
                ' Falls back to BS_EN_STD when the case has no project.
                Return _SRCase.SRProject.Standard
            Catch ex As Exception
                Return SR_STANDARD.BS_EN_STD
            End Try
        End Get
    End Property

#End Region

#Region "Commands"

    Private Sub RegisterCommands()
        RegisterInsertLineCommand()
        RegisterRemoveLineCommand()
    End Sub

    Private Sub UnRegisterCommands()

        Try
            _GlobalCommands.InsertLineCommand.UnregisterCommand(_InsertLineCommand)
            _GlobalCommands.RemoveLineCommand.UnregisterCommand(_RemoveLineCommand)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RegisterInsertLineCommand()

        Try
            _GlobalCommands.InsertLineCommand.RegisterCommand(_InsertLineCommand)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RegisterRemoveLineCommand()

        Try
            _GlobalCommands.RemoveLineCommand.RegisterCommand(_RemoveLineCommand)
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Event Handlers"

    Private Sub AddEventHandlers()
        Try
            AddHandler _SRCase.Lines.CollectionChanged, AddressOf Lines_CollectionChanged
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Init view model"

    Private Sub InitLineViewModels()

        Try
            For Each item As SRLine In _SRCase.Lines
                _LineViewModels.Add(_LineViewModelFactory.CreateLineViewModel(item))
            Next

            _LineCount = _LineViewModels.Count

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Private Methods"

    Private Function CreateNewline() As SRLine

        Try

            Dim result As SRLine = _ModelFactory.CreateLine(Standard)

            ' The new line's service-entrance SPD follows the case's lightning protection system.
            ' A value of 0 keeps whatever the model factory set, 1 to 3 are copied as they are,
            ' and any other value, for example 5, becomes 4. PSPDe is then looked up in TableB3 at
            ' that index, so system 2 yields the TableB3 entry at index 2.
            Select Case _SRCase.LightningProtectionSystem
                Case 0
                Case 1, 2, 3
                    result.ServiceEntranceSpd = _SRCase.LightningProtectionSystem
                Case Else
                    result.ServiceEntranceSpd = 4
            End Select

            result.PSPDe = _SRDataRepository.GetValueFromIndex(Standard, "TableB3", result.ServiceEntranceSpd)

            Return result
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Class Specific Properties & Shared Properties"

    Private ReadOnly _LineViewModels As New ObservableCollection(Of ILineViewModel)

    Private _IsSelected As Boolean
    Private _SelectedIndex As Integer

    ''' <summary>
    ''' Field initialisers create both commands before the constructor body runs, which
    ''' RegisterCommands relies on. CanExecute is re-queried only when RaiseCanExecuteChanged is
    ''' called.
    ''' </summary>
    Private ReadOnly _InsertLineCommand As New DelegateCommand(AddressOf InsertLineCommandDelegate, AddressOf CanInsertLineCommandDelegate)
    Private ReadOnly _RemoveLineCommand As New DelegateCommand(AddressOf RemoveLineCommandDelegate, AddressOf CanRemoveLineCommandDelegate)

    Private _LineCount As Integer

    Private _ProjectCloseEventToken As SubscriptionToken

#End Region

#Region "Private Methods"

    Private Sub TryUpdateSelectedLineActivationStatus(ByVal index As Integer, ByVal Status As Boolean)
        Try
            ' Indexes outside the view model list, including -1 for no selection, are ignored, and
            ' errors from the activation helper are swallowed.
            If _LineViewModels.Count > index AndAlso index > -1 Then
                ActivationHelper.UpdateActivationStatus(_LineViewModels(index), Status)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "ISupportUndo Implementation"

    ''' <summary>
    ''' Returns the same undo token as the line section view models, so line and section edits share
    ''' one undo history.
    ''' </summary>
    Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
        Return _UndoService.UndoToken
    End Function

    ''' <summary>
    ''' Runs after every change to the case's Lines collection. Each added line gets a new view
    ''' model inserted at NewStartingIndex. Each removed line removes the view model at
    ''' OldStartingIndex once, which clears the whole contiguous block because later items shift
    ''' down. Replace, Move and Reset leave the view model list unchanged but are still passed to
    ''' the undo service.
    ''' </summary>
    Private Sub Lines_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

        Try

            ' The view model update and the recorded collection change are grouped into one batch
            ' named "Lines".
            _UndoService.BeginChangeSetBatch("Lines", True)

            If e.Action = NotifyCollectionChangedAction.Add Then
                For Each item As SRLine In e.NewItems
                    _LineViewModels.Insert(e.NewStartingIndex, _LineViewModelFactory.CreateLineViewModel(item))
                Next
            ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
                For Each item As SRLine In e.OldItems
                    _LineViewModels.RemoveAt(e.OldStartingIndex)
                Next
            End If

            _UndoService.OnCollectionChanged(Me, "Lines", _SRCase.Lines, e)
            _UndoService.EndChangeSetBatch()

        Catch ex As Exception

        End Try
        ' This sits outside the Try, so the Remove command's enabled state is refreshed even if
        ' the update above failed.
        RemoveLineCommand.RaiseCanExecuteChanged()
    End Sub

#End Region

#Region "EventAggregator"

    Private Sub SubscribeToProjectCloseEvent()

        Try

            Dim ProjectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()
            ' Any earlier subscription is dropped first, so a repeat call never leaves two
            ' handlers. The handler runs on the UI thread, and False tells Prism to keep only a
            ' weak reference to this view model.
            If Not _ProjectCloseEventToken Is Nothing Then
                ProjectCloseEvent.Unsubscribe(_ProjectCloseEventToken)
            End If

            _ProjectCloseEventToken = ProjectCloseEvent.Subscribe(AddressOf OnProjectCloseEvent, ThreadOption.UIThread, False)

        Catch ex As Exception

        End Try

    End Sub


    Private Sub OnProjectCloseEvent(ByVal msg As ProjectCloseEventMessage)

        Try
            ' Detaches this view model's commands from the global ones so they stop receiving
            ' global invocations, then drops the subscription so the handler runs only once.
            UnRegisterCommands()
            _EventAggregator.GetEvent(Of ProjectCloseEvent)().Unsubscribe(_ProjectCloseEventToken)

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Override Methods"

    'Keep track of which line is active
    Public Overrides Property IsActive As Boolean
        Get
            Return MyBase.IsActive
        End Get
        Set(value As Boolean)
            ' Besides storing the flag, this refreshes the selected line's activation with the new
            ' value and copies the value onto both commands' IsActive flags.
            MyBase.IsActive = value
            TryUpdateSelectedLineActivationStatus(_SelectedIndex, value And IsSelected)
            _InsertLineCommand.IsActive = value
            _RemoveLineCommand.IsActive = value
        End Set
    End Property

#End Region

End Class


End Namespace
