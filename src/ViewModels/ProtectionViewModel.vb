' Presents a case's protection settings to the view. It wraps the SRCase and keeps one zone view
' model for each zone in the case's Zones collection, kept in step with that collection. It
' exposes the lightning protection system choice as a row of a table looked up for the project's
' standard. Case-level edits, such as the system choice and CostOfLPS, are recorded with the undo
' service. Choosing the row with Index 0 asks the user for confirmation first, and the answer is
' passed into the undo batch. Property changes on the case are forwarded to the base class with an
' "SRCase." prefix.
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Modules.Core.ViewModels
Imports System.Collections.ObjectModel
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Infrastructure.Localisation
Imports System.Collections.Specialized
Imports StrikeRisk.DAL
Imports MonitoredUndo
Imports StrikeRisk.Resources.Enums

Namespace ViewModels

    Public Class ProtectionViewModel
        Inherits ViewModelBase
        Implements IProtectionViewModel
        Implements ISupportsUndo

        Private ReadOnly _SRCase As SRCase
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _ProtectionZoneViewModelFactory As IProtectionZoneViewModelFactory
        Private ReadOnly _MessageBoxService As IMessageBoxService
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _SRDataRepository As ISRDataRepository
        ''' <summary>
        ''' The collection instance never changes; it is only inserted into or removed from, so
        ''' bindings keep the same list. Position i holds the view model for zone i of
        ''' _SRCase.Zones.
        ''' </summary>
        Private ReadOnly _ProtectionZoneViewModels As New ObservableCollection(Of IProtectionZoneViewModel)
        Private _IsSelected As Boolean
        Private _SelectedIndex As Integer
        ''' <summary>
        ''' Stays Nothing when the repository returns no table for the standard; the selected item
        ''' is then left as Nothing too.
        ''' </summary>
        Private ReadOnly _LightningProtectionSystemTable As SRTable
        Private _LightningProtectionSystemSelectedItem As SRTableRow

        Public Sub New(SRCase As SRCase, UndoService As IUndoService, ProtectionZoneViewModelFactory As IProtectionZoneViewModelFactory, MessageBoxService As IMessageBoxService, ResourceManagerService As IResourceManagerService, SRDataRepository As ISRDataRepository)

            _SRCase = SRCase
            _UndoService = UndoService
            _ProtectionZoneViewModelFactory = ProtectionZoneViewModelFactory
            _MessageBoxService = MessageBoxService
            _ResourceManagerService = ResourceManagerService
            _SRDataRepository = SRDataRepository
            ' Zone view models are built from the current zones before the CollectionChanged
            ' handler is attached, so the initial zones are not added a second time by the
            ' handler.
            InitaliseProtectionZoneViewModels()
            AddEventHandlers()

            ' Standard is read through the property below, so a case without a project looks up
            ' the table for standard 0.
            _LightningProtectionSystemTable = _SRDataRepository.GetSRTable(Standard, "LightningProtectionSystem")
            If Not _LightningProtectionSystemTable Is Nothing Then
                ' The case stores the system choice as an index into the table rows. Assigning the
                ' field directly, instead of through the property, means loading records no undo
                ' entry, shows no dialog and writes nothing back to the case.
                _LightningProtectionSystemSelectedItem = _LightningProtectionSystemTable.SRTableRows(_SRCase.LightningProtectionSystem)
            End If

        End Sub

        Public ReadOnly Property ProtectionZoneViewModels As ObservableCollection(Of IProtectionZoneViewModel) Implements IProtectionViewModel.ProtectionZoneViewModels
            Get
                Return _ProtectionZoneViewModels
            End Get
        End Property

        Public Property IsSelected As Boolean Implements IProtectionViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
            End Set
        End Property

        Public Property SelectedIndex As Integer Implements IProtectionViewModel.SelectedIndex
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                If _SelectedIndex <> value Then
                    ' The old and new values are handed to the undo service before the field
                    ' changes, so undo can restore the old index. Setting the same value records
                    ' nothing and raises no event.
                    _UndoService.OnChanging(Me, "SelectedIndex", _SelectedIndex, value)
                    _SelectedIndex = value
                    RaisePropertyChanged("SelectedIndex")
                End If
            End Set
        End Property

        '************************************************************************************

        '                               Properties which don't change with selected zone

        '************************************************************************************

        Public Property PB As Double Implements IProtectionViewModel.PB
            Get
                ' PB is written by the LightningProtectionSystemSelectedItem setter, which copies
                ' the chosen row's Value into the case.
                Return _SRCase.PB
            End Get
            Set(value As Double)

            End Set
        End Property

        Public Property CostOfLPS As Double Implements IProtectionViewModel.CostOfLPS
            Get
                Return _SRCase.CostOfLPS
            End Get
            Set(value As Double)
                ' SetPropertyValue writes into the case's CostOfLPS and records the change with
                ' the undo service; the change event is raised only when it reports that the value
                ' changed.
                If SetPropertyValue(Of Double)(_SRCase.CostOfLPS, value, Function() CostOfLPS, _UndoService, False) Then
                    RaisePropertyChanged(Function() CostOfLPS)
                End If
            End Set
        End Property

        Private Sub AddEventHandlers()

            ' Any exception while attaching is caught and ignored, so construction continues
            ' without the handlers.
            Try
                AddHandler _SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                AddHandler _SRCase.Zones.CollectionChanged, AddressOf Zones_CollectionChanged

            Catch ex As Exception

            End Try

        End Sub

        Private Sub InitaliseProtectionZoneViewModels()

            Try
                ' Zones are visited in collection order, so each view model's index matches its
                ' zone's index.
                For Each _SRZone In _SRCase.Zones
                    _ProtectionZoneViewModels.Add(_ProtectionZoneViewModelFactory.CreateProtectionZoneViewModel(_SRZone))
                Next
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        Private Sub Zones_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

            Try
                ' Each added zone gets a new view model inserted at NewStartingIndex; for example,
                ' a zone inserted at position 2 of three gets its view model at index 2.
                If e.Action = NotifyCollectionChangedAction.Add Then
                    For Each _SRZone As SRZone In e.NewItems
                        _ProtectionZoneViewModels.Insert(e.NewStartingIndex, _ProtectionZoneViewModelFactory.CreateProtectionZoneViewModel(_SRZone))
                    Next
                ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
                    ' RemoveAt uses the same index on every pass because later items shift down.
                    ' Removing two zones starting at index 1 takes out positions 1 and 2 of the
                    ' original list. Actions other than Add and Remove leave the list unchanged.
                    For Each _SRZone As SRZone In e.OldItems
                        _ProtectionZoneViewModels.RemoveAt(e.OldStartingIndex)
                    Next
                End If
            Catch ex As Exception

            End Try

        End Sub

        Private Sub SRCase_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            ' The "SRCase." prefix keeps case-level names apart from the "Zone." and "Protection."
            ' names that ProtectionZoneViewModel forwards the same way.
            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)

        End Sub

        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            ' Undo entries recorded by this view model are grouped under the undo service's token.
            Return _UndoService.UndoToken
        End Function

        Public ReadOnly Property Standard As Integer Implements IProtectionViewModel.Standard
            Get
                ' Any failure reading the case's project, such as a missing SRProject, yields 0.
                Try
                    Return _SRCase.SRProject.Standard
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        Public Property LightningProtectionSystemSelectedItem As SRTableRow Implements IProtectionViewModel.LightningProtectionSystemSelectedItem
            Get
                Return _LightningProtectionSystemSelectedItem
            End Get
            Set(value As SRTableRow)

                ' removeVal is passed to the undo batch. It is 1 only when the user answers Yes to
                ' the prompt below.
                Dim removeVal As Integer = 0
                ' No prompt during undo or redo, so replaying a change back to row 0 keeps
                ' removeVal at 0.
                If _UndoService.IsUndoingOrRedoing = False Then
                    If value.Index = 0 Then
                        Dim caption As String = _ResourceManagerService.GetResourceString("CoreStrings", "ProtectionViewModel_StrikeRiskConfirmationRequest")
                        Dim message As String = _ResourceManagerService.GetResourceString("CoreStrings", "ProtectionViewModel_RemoveSPDs")
                        If _MessageBoxService.Show(message, caption, GenericMessageBoxButton.YesNo) = GenericMessageBoxResult.Yes Then
                            removeVal = 1
                        End If
                    End If
                End If


                ' The batch is opened before anything changes, so the selected row, the case index
                ' and PB are undone together as one step.
                _UndoService.BeginChangeSetBatch("LightningProtectionSystem", True, removeVal)

                ' Example: choosing a row with Index 2 and Value 0.05 sets the case's
                ' LightningProtectionSystem to 2 and PB to 0.05. Nothing is written when
                ' SetPropertyValue reports no change.
                If SetPropertyValue(Of SRTableRow)(_LightningProtectionSystemSelectedItem, value, Function() LightningProtectionSystemSelectedItem, _UndoService, False) Then
                    _SRCase.LightningProtectionSystem = _LightningProtectionSystemSelectedItem.Index         ' will remove the SPD's if Bjr=0
                    _SRCase.PB = _LightningProtectionSystemSelectedItem.Value
                    RaisePropertyChanged(Function() LightningProtectionSystemSelectedItem)
                End If

                ' The batch is closed whether or not the value changed.
                _UndoService.EndChangeSetBatch()
            End Set
        End Property

        Public ReadOnly Property LightningProtectionSystemTable As SRTable Implements IProtectionViewModel.LightningProtectionSystemTable
            Get
                Return _LightningProtectionSystemTable
            End Get
        End Property


        Public ReadOnly Property ConsiderR4 As Boolean Implements IProtectionViewModel.ConsiderR4
            Get
                Return _SRCase.ConsiderR4
            End Get
        End Property

    End Class

End Namespace
