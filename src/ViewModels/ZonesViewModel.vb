' Keeps an observable list of zone view models in step with the zone collection of one case, and
' exposes commands to insert and remove zones. The commands change only the model collection
' `_SRCase.Zones`. Its CollectionChanged handler then updates the view-model list and records the
' change with the undo service as one batch. The constructor registers the commands with the
' global commands, builds view models for the existing zones, attaches the handler and subscribes
' to project close. Project close unregisters the commands again. IsSelected and IsActive decide
' whether the commands can run.
Option Strict On
Imports System.Collections.ObjectModel
Imports MonitoredUndo
Imports Prism.Commands
Imports Prism.Events
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Resources.Enums

Namespace ViewModels
Public Class ZonesViewModel
    Inherits ViewModelBase
    Implements IZonesViewModel, ISupportsUndo

#Region "Private Members"

    Private ReadOnly _SRCase As SRCase
    Private ReadOnly _ZoneViewModelFactory As IZoneViewModelFactory
    Private ReadOnly _UndoService As IUndoService
    Private ReadOnly _GlobalCommands As IGlobalCommands
    Private ReadOnly _ModelFactory As IModelFactory
    Private ReadOnly _EventAggregator As IEventAggregator
    Private ReadOnly _ResourceManagerService As IResourceManagerService

    ''' <summary>
    ''' Must stay in the same order as `_SRCase.Zones`, because the handler inserts and removes view
    ''' models at the model collection's own indexes.
    ''' </summary>
    Private ReadOnly _ZoneViewModels As New ObservableCollection(Of IZoneViewModel)

    Private ReadOnly _InsertZoneCommand As New DelegateCommand(AddressOf InsertZoneCommandDelegate, AddressOf CanInsertZoneCommandDelegate)
    Private ReadOnly _RemoveZoneCommand As New DelegateCommand(AddressOf RemoveZoneCommandDelegate, AddressOf CanRemoveZoneCommandDelegate)

    Private _IsSelected As Boolean
    Private _SelectedIndex As Integer
    Private _ZoneCount As Integer

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The constructor's call order matters: existing zones are copied once by InitZoneViewModels,
    ''' and only changes made after that arrive through the handler attached by AddEventHandlers.
    ''' </summary>
    Public Sub New(SRCase As SRCase, ZoneViewModelFactory As IZoneViewModelFactory, UndoService As IUndoService, GlobalCommands As IGlobalCommands, ModelFactory As IModelFactory, EventAggregator As IEventAggregator, ResourceManagerService As IResourceManagerService)
        _SRCase = SRCase
        _ZoneViewModelFactory = ZoneViewModelFactory
        _UndoService = UndoService
        _GlobalCommands = GlobalCommands
        _ModelFactory = ModelFactory
        _EventAggregator = EventAggregator
        _ResourceManagerService = ResourceManagerService

        RegisterCommands()
        InitZoneViewModels()
        AddEventHandlers()

        SubscribeToProjectCloseEvent()
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ZoneViewModels As ObservableCollection(Of IZoneViewModel) Implements IZonesViewModel.ZoneViewModels
        Get
            Return _ZoneViewModels
        End Get
    End Property

    Public ReadOnly Property InsertZoneCommand As DelegateCommand Implements IZonesViewModel.InsertZoneCommand
        Get
            Return _InsertZoneCommand
        End Get
    End Property

    Public ReadOnly Property RemoveZoneCommand As DelegateCommand Implements IZonesViewModel.RemoveZoneCommand
        Get
            Return _RemoveZoneCommand
        End Get
    End Property

    Public Property IsSelected As Boolean Implements IZonesViewModel.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            ' Both commands read IsSelected in their can-execute checks, so both are asked to
            ' re-evaluate.
            _InsertZoneCommand.RaiseCanExecuteChanged()
            _RemoveZoneCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property SelectedIndex As Integer Implements IZonesViewModel.SelectedIndex
        Get
            Return _SelectedIndex
        End Get
        Set(value As Integer)
            If _SelectedIndex <> value Then
                ' The old and new values are handed to the undo service before the field changes,
                ' so a selection change can be undone like a data change.
                _UndoService.OnChanging(Me, "SelectedIndex", _SelectedIndex, value)
                _SelectedIndex = value
                RaisePropertyChanged("SelectedIndex")
                RemoveZoneCommand.RaiseCanExecuteChanged()
            End If
        End Set
    End Property

#End Region

#Region "Command Delegates"

    Private Sub InsertZoneCommandDelegate()
        ' Only the model is changed here; the matching view model is created by
        ' Zones_CollectionChanged. Add appends, so with three zones the new one arrives at index
        ' 3.
        Dim SRZone As SRZone = CreateNewZone()
        _SRCase.Zones.Add(SRZone)
    End Sub

    Private Function CanInsertZoneCommandDelegate() As Boolean
        Return IsSelected
    End Function

    Private Sub RemoveZoneCommandDelegate()
        Try
            ' An index outside the collection, such as -1 when nothing is selected, makes RemoveAt
            ' throw, and the catch below turns this into no change.
            _SRCase.Zones.RemoveAt(SelectedIndex)
        Catch ex As Exception
            'cannot remove Zone
        End Try
    End Sub

    Private Function CanRemoveZoneCommandDelegate() As Boolean
        ' Keeps at least one zone: with two zones removal is allowed, and after it the count of
        ' one disables the command. `And` evaluates both sides.
        Return ZoneViewModels.Count > 1 And IsSelected
    End Function

#End Region

#Region "Private Properties"

    Private ReadOnly Property Standard As SR_STANDARD
        Get
            Try
                ' If reading the project's standard or converting it fails, for example with no
                ' project set, new zones are built for BS_EN_STD.
                Return CType(_SRCase.SRProject.Standard, SR_STANDARD)
            Catch ex As Exception
                Return SR_STANDARD.BS_EN_STD
            End Try
        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Sub InitZoneViewModels()
        Try
            For Each Zone As SRZone In _SRCase.Zones
                _ZoneViewModels.Add(_ZoneViewModelFactory.CreateZoneViewModel(Zone))
            Next
            _ZoneCount = _ZoneViewModels.Count

        Catch ex As Exception
            ' A failure while building a view model propagates out of the constructor.
            Throw ex
        End Try
    End Sub

    Private Sub PublishZoneAddedEvent(SRZone As SRZone)
        Try
            _EventAggregator.GetEvent(Of ZoneAddedEvent).Publish(New ZoneAddedEventMessage(SRZone))
        Catch ex As Exception
            'cannot publish event
        End Try
    End Sub

    Private Sub PublishZoneRemovedEvent(SRZone As SRZone)
        Try
            _EventAggregator.GetEvent(Of ZoneRemovedEvent).Publish(New ZoneRemovedEventMessage(SRZone))
        Catch ex As Exception
            'cannot publish event
        End Try
    End Sub

    Private Sub AddEventHandlers()
        Try
            AddHandler _SRCase.Zones.CollectionChanged, AddressOf Zones_CollectionChanged
        Catch ex As Exception
            'cannot add event handlers
        End Try
    End Sub

#Region "Register Commands"

    Private Sub RegisterCommands()
        Try
            _GlobalCommands.InsertZoneCommand.RegisterCommand(_InsertZoneCommand)
            _GlobalCommands.RemoveZoneCommand.RegisterCommand(_RemoveZoneCommand)
        Catch ex As Exception
            'cannot register commands
        End Try
    End Sub

    Private Sub UnRegisterCommands()
        Try
            _GlobalCommands.InsertZoneCommand.UnregisterCommand(_InsertZoneCommand)
            _GlobalCommands.RemoveZoneCommand.UnregisterCommand(_RemoveZoneCommand)
        Catch ex As Exception
            'cannot unregister commands
        End Try
    End Sub

#End Region

    Private Function CreateNewZone() As SRZone
        Try
            Return _ModelFactory.CreateZone(Standard)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#Region "Event Handlers"

    Private Sub Zones_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Try
            ' Groups the view-model update and the recorded collection change into one undo step.
            _UndoService.BeginChangeSetBatch("Zones", True)
            If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
                For Each Zone As SRZone In e.NewItems
                    ' For a single appended zone, NewStartingIndex is the old count, so the view
                    ' model lands at the same position as its zone.
                    _ZoneViewModels.Insert(e.NewStartingIndex, _ZoneViewModelFactory.CreateZoneViewModel(Zone))
                Next
            ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
                For Each Zone As SRZone In e.OldItems
                    ' Removing index 1 of three zones removes the view model at index 1, which
                    ' leaves two items in both lists.
                    _ZoneViewModels.RemoveAt(e.OldStartingIndex)
                Next
            End If
            ' An undo of this change acts on `_SRCase.Zones`, whose CollectionChanged event brings
            ' the view models back in line through this same handler.
            _UndoService.OnCollectionChanged(Me, "Zones", _SRCase.Zones, e)
            _UndoService.EndChangeSetBatch()
        Catch ex As Exception
            'cannot handle collection change
        End Try

        ' This runs outside the Try so that removal availability is re-checked even if syncing
        ' failed, since the zone count may have changed.
        RemoveZoneCommand.RaiseCanExecuteChanged()
    End Sub

#End Region

#End Region

#Region "ISupportsUndo"

    Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
        ' The service's UndoToken is returned, so changes recorded by this view model belong to
        ' the undo stack held under that token.
        Return _UndoService.UndoToken
    End Function

#End Region

#Region "Overrides"

    Public Overrides Property IsActive As Boolean
        Get
            Return MyBase.IsActive
        End Get
        Set(value As Boolean)
            MyBase.IsActive = value
            ' Passes activity on to the commands, so the global composite commands can tell
            ' whether this view's commands are the active ones.
            _InsertZoneCommand.IsActive = value
            _RemoveZoneCommand.IsActive = value
        End Set
    End Property

#End Region

#Region "Events"

    Private _ProjectCloseEventToken As SubscriptionToken

    Private Sub SubscribeToProjectCloseEvent()
        Try
            Dim ProjectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of Infrastructure.Events.ProjectCloseEvent)()
            ' Drops an earlier subscription first, so OnProjectCloseEvent never runs twice for one
            ' close.
            If _ProjectCloseEventToken IsNot Nothing Then
                ProjectCloseEvent.Unsubscribe(_ProjectCloseEventToken)
            End If
            ' Handled on the UI thread. False means the event holds only a weak reference, so the
            ' subscription alone does not keep this view model alive.
            _ProjectCloseEventToken = ProjectCloseEvent.Subscribe(AddressOf OnProjectCloseEvent, ThreadOption.UIThread, False)
        Catch ex As Exception
            'cannot subscribe to ProjectCloseEvent
        End Try
    End Sub

    Private Sub OnProjectCloseEvent(msg As ProjectCloseEventMessage)
        Try
            ' The global commands stop routing to this view model's commands before the
            ' project-close subscription is removed.
            UnRegisterCommands()
            _EventAggregator.GetEvent(Of ProjectCloseEvent).Unsubscribe(_ProjectCloseEventToken)
        Catch ex As Exception
            'cannot close project
        End Try
    End Sub

#End Region

End Class
End Namespace
