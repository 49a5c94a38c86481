' Presents one line model to the UI and keeps the model, its undo history and the case settings
' consistent while the user edits it. The constructor stores its services, mirrors the model's
' line sections into child view models, registers the insert and remove commands with the global
' commands, attaches model and case event handlers, subscribes to project close and then looks up
' the reference tables for the project's standard. Setters route model writes through the undo
' service. Model and case events re-raise dependent properties and revalidate. The SPD indexes are
' realigned whenever the case's lightning protection system changes. Closing the project
' unregisters the commands and ends the subscription.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Prism.Commands
Imports Prism.Events
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.DAL
Imports System.ComponentModel.DataAnnotations
Imports MonitoredUndo

Namespace ViewModels

    ''' <summary>
    ''' LineViewModel exposes a Line model object to the UI and
    ''' provides the presentation logic for the UI.
    ''' </summary>
    '''<remarks>Each Line object owns a LineSections ObservableCollection of LineSection objects. For the UI, a LineSectionViewModel is
    '''created for each of these objects. The LineViewModel maintains an ObservableCollection of LineSectionViewModel objects
    ''' corresponding to the LineSection objects in the LineSections collection. Note that the ViewModels in this collection, if selected
    ''' cause the UI to show the properties of the underlying LineSection object and its subcomponents.</remarks>
    Public Class LineViewModel
        Inherits ViewModelBase
        Implements ILineViewModel, ISupportsUndo

#Region "Fields"

        ''' <summary>
        ''' The model being shown. Nearly every property getter reads straight from it, and the
        ''' setters write back into it, so this view model holds little state of its own.
        ''' </summary>
        Private ReadOnly _SRLine As SRLine
        Private ReadOnly _LineSectionViewModelFactory As ILineSectionViewModelFactory
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _StructuresViewModel As IStructuresViewModel
        Private ReadOnly _GlobalCommands As IGlobalCommands
        Private ReadOnly _ModelFactory As IModelFactory
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _SRDataRepository As ISRDataRepository
        ''' <summary>
        ''' Kept position for position with _SRLine.LineSections. LineSections_CollectionChanged
        ''' inserts and removes by the model's event indexes, so entry i here always wraps section
        ''' i.
        ''' </summary>
        Private ReadOnly _LineSectionViewModels As ObservableCollection(Of ILineSectionViewModel) = New ObservableCollection(Of ILineSectionViewModel)
        ''' <summary>
        ''' Both commands are built in field initialisers, so they already exist when the
        ''' constructor registers them with the global commands. Their CanExecute checks read
        ''' IsSelected, Standard and the section count.
        ''' </summary>
        Private ReadOnly _InsertLineSectionCommand As DelegateCommand = New DelegateCommand(AddressOf InsertLineSectionCommandDelegate, AddressOf CanInsertLineSectionCommandDelegate)
        Private ReadOnly _RemoveLineSectionCommand As DelegateCommand = New DelegateCommand(AddressOf RemoveLineSectionCommandDelegate, AddressOf CanRemoveLineSectionCommandDelegate)
        Private _IsSelected As Boolean
        Private _SelectedSectionIndex As Integer
        Private _LineSectionCount As Integer
        ''' <summary>
        ''' Each reference table is looked up once, in the constructor, for the standard in force at
        ''' that moment. A table that is not found stays Nothing, and its selected item then also
        ''' stays Nothing.
        ''' </summary>
        Private ReadOnly _IncomingLineTypeTable As SRTable
        ''' <summary>
        ''' Each selected row holds the table row at the index stored on the model. Its setter
        ''' writes that row's Index back, and some setters also copy the row's Value into a model
        ''' field.
        ''' </summary>
        Private _IncomingLineTypeSelectedItem As SRTableRow
        Private ReadOnly _ConnectedEquipmentWithstandTable As SRTable
        Private ReadOnly _IncomingLineShieldingTable As SRTable
        Private ReadOnly _InternalWiringTypeTable As SRTable
        Private ReadOnly _LineLocationRelativeToSurroundingsTable As SRTable

        Private _LineLocationRelativeToSurroundingsSelectedItem As SRTableRow
        Private _InternalWiringTypeSelectedItem As SRTableRow
        Private _IncomingLineShieldingSelectedItem As SRTableRow
        Private _ConnectedEquipmentWithstandSelectedItem As SRTableRow

        ''' <summary>
        ''' Default caption prefix. InitaliseResourceStrings replaces it with the localised string
        ''' when that lookup succeeds and leaves it as is when the lookup fails.
        ''' </summary>
        Private LineViewModel_Line As String = "Line"
        ''' <summary>
        ''' Held so the project close subscription can be replaced on a second subscribe and removed
        ''' when the project closes.
        ''' </summary>
        Private _ProjectCloseEventToken As SubscriptionToken

        ''' <summary>
        ''' Sentinel for "no remote structure". RemoteStructures lists it first, and the
        ''' ConnectedRemoteStructure setter recognises it by reference and then stores -1 on the
        ''' model.
        ''' </summary>
        Private ReadOnly _NullStructure As New SRStructure With {.Identification = "None"}
        ''' <summary>
        ''' Filled lazily from the model on the first read of ConnectedRemoteStructure.
        ''' RemoteStructures also reads it to keep the current choice in the list.
        ''' </summary>
        Private _ConnectedRemoteStructure As SRStructure
        Private _RemoteStructures As List(Of SRStructure)
#End Region
#Region "Constructors"
        ''' <summary>
        ''' The steps run in a set order. Section view models are built before the collection
        ''' handlers are attached, so that initial fill is neither mirrored twice nor recorded for
        ''' undo. Standard reads through the model's case and project, so the table lookups depend
        ''' on those being set. A stored index outside a table's rows makes its indexer throw, and
        ''' that exception aborts construction.
        ''' </summary>
        Public Sub New(ByVal SRLine As SRLine, ByVal LineSectionViewModelFactory As ILineSectionViewModelFactory,
                       ByVal UndoService As IUndoService, ByVal StructuresViewModel As IStructuresViewModel,
                       ByVal GlobalCommands As IGlobalCommands, ByVal ModelFactory As IModelFactory,
                       ByVal ResourceManagerService As IResourceManagerService, ByVal EventAggregator As IEventAggregator,
                       SRDataRepository As ISRDataRepository)

            _SRLine = SRLine
            _LineSectionViewModelFactory = LineSectionViewModelFactory
            _UndoService = UndoService
            _StructuresViewModel = StructuresViewModel
            _GlobalCommands = GlobalCommands
            _ModelFactory = ModelFactory
            _ResourceManagerService = ResourceManagerService
            _EventAggregator = EventAggregator
            _SRDataRepository = SRDataRepository
            ' Runs before AddEventHandlers. Otherwise LineSections_CollectionChanged would not yet
            ' be listening, but the ordering keeps the two paths from ever both adding view models
            ' for the same sections.
            InitLineSectionViewModels()

            ' Registration puts this line's commands into the global composite commands. The
            ' IsActive override below passes this view model's active state on to both commands.
            RegisterCommands()
            AddEventHandlers()
            SubscribeToProjectCloseEvent()

            InitaliseResourceStrings()

            'Get reference tables
            _IncomingLineTypeTable = _SRDataRepository.GetSRTable(Standard, "IncomingLineType")
            _ConnectedEquipmentWithstandTable = _SRDataRepository.GetSRTable(Standard, "ConnectedEquipmentWithstand")
            _IncomingLineShieldingTable = _SRDataRepository.GetSRTable(Standard, "IncomingLineShielding")
            _InternalWiringTypeTable = _SRDataRepository.GetSRTable(Standard, "InternalWiringType")
            _LineLocationRelativeToSurroundingsTable = _SRDataRepository.GetSRTable(Standard, "LineLocationRelativeToSurroundings")

            If _IncomingLineTypeTable IsNot Nothing Then
                ' Selects by position. For example, a stored IncomingLineType of 2 selects the
                ' third row. The same rule applies to the four blocks that follow.
                _IncomingLineTypeSelectedItem = _IncomingLineTypeTable.SRTableRows.Item(_SRLine.IncomingLineType)
            End If

            If _ConnectedEquipmentWithstandTable IsNot Nothing Then
                _ConnectedEquipmentWithstandSelectedItem = _ConnectedEquipmentWithstandTable.SRTableRows.Item(_SRLine.ConnectedEquipmentWithstand)
            End If

            If _IncomingLineShieldingTable IsNot Nothing Then
                _IncomingLineShieldingSelectedItem = _IncomingLineShieldingTable.SRTableRows.Item(_SRLine.IncomingLineShielding)
            End If

            If _InternalWiringTypeTable IsNot Nothing Then
                _InternalWiringTypeSelectedItem = _InternalWiringTypeTable.SRTableRows.Item(_SRLine.InternalWiringType)
            End If

            If _LineLocationRelativeToSurroundingsTable IsNot Nothing Then
                _LineLocationRelativeToSurroundingsSelectedItem = _LineLocationRelativeToSurroundingsTable.SRTableRows.Item(_SRLine.LocationRelativeToSurroundings)
            End If
        End Sub
#End Region
#Region "Properties"

#Region "Public properties"
        ''' <summary>
        ''' Reads the standard from the case's project. It returns 0 when the line has no case and
        ''' also when any exception occurs along that chain, so callers such as UserDefinedIndex and
        ''' the labels then take their standard-0 branch.
        ''' </summary>
        Public Overloads ReadOnly Property Standard() As Integer Implements ILineViewModel.Standard
            Get
                Try
                    If Not IsNothing(_SRLine.SRCase) Then
                        Return _SRLine.SRCase.SRProject.Standard
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property
        ''' <summary>
        ''' A change re-raises CanExecuteChanged on both commands, because both can-execute checks
        ''' test IsSelected.
        ''' </summary>
        Public Property IsSelected() As Boolean Implements ILineViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                If _IsSelected <> value Then
                    _IsSelected = value
                    _InsertLineSectionCommand.RaiseCanExecuteChanged()
                    _RemoveLineSectionCommand.RaiseCanExecuteChanged()
                End If
            End Set
        End Property

        Public Property Identification() As String Implements ILineViewModel.Identification
            Get
                Return _SRLine.Identification
            End Get
            Set(value As String)
                ' Unequal values only. The old and new values go to OnChanging before the model is
                ' written, so the undo service can restore the earlier identification.
                If _SRLine.Identification <> value Then
                    _UndoService.OnChanging(Me, "Identification", _SRLine.Identification, value)
                    _SRLine.Identification = value
                    RaisePropertyChanged("Identification")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Opens its own undo batch only when none is open, so the PSPDc lookup, the index change
        ''' and any ServiceEntranceSpd follow-up undo together. Calls made from
        ''' LightningProtectionSystem_Changed or from another setter join the batch the caller
        ''' already has.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property CoordinatedSpdSet() As Integer Implements ILineViewModel.CoordinatedSpdSet
            Get
                Return _SRLine.CoordinatedSpdSet
            End Get
            Set(value As Integer)
                Dim wasInBatch = _UndoService.IsInBatch
                If Not wasInBatch Then _UndoService.BeginChangeSetBatch("CoordinatedSpdSet", True)
                ' PSPDc is refreshed from the row of TableB3 at the new index. This happens before
                ' the change test, so it runs even when the index is unchanged.
                PSPDc = _SRDataRepository.GetValueFromIndex(Standard, "TableB3", value)
                If SetPropertyValue(_SRLine.CoordinatedSpdSet, value, Function() CoordinatedSpdSet,
                                    _UndoService, False) Then
                    ' Ignores 0 and the user-defined index. Otherwise the service entrance SPD
                    ' follows the new set unless it already holds set + 4 or the user-defined
                    ' index. For example, under standard 0 with set 2: a ServiceEntranceSpd of 3
                    ' becomes 2, while 6 or 9 is left alone.
                    If _SRLine.CoordinatedSpdSet <> 0 AndAlso _SRLine.CoordinatedSpdSet <> UserDefinedIndex() Then
                        If ServiceEntranceSpd <> _SRLine.CoordinatedSpdSet + 4 AndAlso ServiceEntranceSpd <> UserDefinedIndex() Then
                            ServiceEntranceSpd = _SRLine.CoordinatedSpdSet
                        End If
                    End If
                    RaisePropertyChanged(Function() CoordinatedSpdSet)

                End If
                If Not wasInBatch Then _UndoService.EndChangeSetBatch()
            End Set
        End Property

        ''' <summary>
        ''' Uses the same batching pattern as CoordinatedSpdSet, so it nests inside that setter's
        ''' batch when that setter calls it.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property ServiceEntranceSpd() As Integer Implements ILineViewModel.ServiceEntranceSpd
            Get
                Return _SRLine.ServiceEntranceSpd
            End Get
            Set(value As Integer)
                Dim wasInBatch = _UndoService.IsInBatch
                If Not wasInBatch Then _UndoService.BeginChangeSetBatch(NameOf(ServiceEntranceSpd), True)
                ' PSPDe is refreshed from TableB3 at the new index before the change test, so even
                ' an unchanged index re-reads it.
                PSPDe = _SRDataRepository.GetValueFromIndex(Standard, "TableB3", value)
                If SetPropertyValue(_SRLine.ServiceEntranceSpd, value, Function() ServiceEntranceSpd,
                                    _UndoService, False) Then
                    RaisePropertyChanged(Function() ServiceEntranceSpd)
                End If
                If Not wasInBatch Then _UndoService.EndChangeSetBatch()
            End Set
        End Property

        ''' <summary>
        ''' The value is usually written by the CoordinatedSpdSet setter from TableB3.
        ''' PropertyChanged is raised only when SetPropertyValue returns True.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property PSPDc() As Double Implements ILineViewModel.PSPDc
            Get
                Return _SRLine.PSPDc
            End Get
            Set(value As Double)
                If SetPropertyValue(_SRLine.PSPDc, value, Function() PSPDc,
                                    _UndoService, False) Then
                    RaisePropertyChanged(Function() PSPDc)
                End If
            End Set
        End Property
#End Region
#Region "Friend properties"
        ''' <summary>
        ''' Gives other code in the assembly direct access to the wrapped model, for example to
        ''' reach its case.
        ''' </summary>
        Friend ReadOnly Property SRLine() As SRLine Implements ILineViewModel.SRLine
            Get
                Return _SRLine
            End Get
        End Property
#End Region

        <Infrastructure.ModelProperty>
        Public ReadOnly Property LineSectionViewModels() As ObservableCollection(Of ILineSectionViewModel) Implements ILineViewModel.LineSectionViewModels
            Get
                Return _LineSectionViewModels
            End Get
        End Property

        ''' <summary>
        ''' Recorded for undo. RemoveLineSectionCommandDelegate uses it as the position to remove,
        ''' so it must be a valid index into LineSections when that command runs.
        ''' </summary>
        Public Property SelectedSectionIndex() As Integer Implements ILineViewModel.SelectedSectionIndex
            Get
                Return _SelectedSectionIndex
            End Get
            Set(value As Integer)
                If _SelectedSectionIndex <> value Then
                    _UndoService.OnChanging(Me, "SelectedSectionIndex", _SelectedSectionIndex, value)
                    _SelectedSectionIndex = value
                    RaisePropertyChanged("SelectedSectionIndex")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Reads the model value. Writes through this property do not reach the model.
        ''' </summary>
        Public Property PLD() As Double Implements ILineViewModel.PLD
            Get
                Return _SRLine.PLD
            End Get
            Set(ByVal value As Double)

            End Set
        End Property
        Public Property PLI() As Double Implements ILineViewModel.PLI
            Get
                Return _SRLine.PLI
            End Get
            Set(ByVal value As Double)
            End Set
        End Property

        ''' <summary>
        ''' Written by the ServiceEntranceSpd setter from TableB3, through SetPropertyValue with the
        ''' undo service.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property PSPDe() As Double Implements ILineViewModel.PSPDe
            Get
                Return _SRLine.PSPDe
            End Get
            Set(value As Double)
                If SetPropertyValue(_SRLine.PSPDe, value, Function() PSPDe, _UndoService, False) Then
                    RaisePropertyChanged(Function() PSPDe)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Standards 0 and 1 show "PSPDe" and all higher standards show "PEB". A line without a
        ''' case counts as standard 0.
        ''' </summary>
        Public ReadOnly Property PSPDeLabel() As String Implements ILineViewModel.PSPDeLabel
            Get

                If Standard < 2 Then
                    Return "PSPDe"
                Else
                    Return "PEB"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Uses the same cut-off as PSPDeLabel: below 2 shows "PSPDc", and 2 or above shows "PSPD".
        ''' </summary>
        Public ReadOnly Property PSPDcLabel() As String Implements ILineViewModel.PSPDcLabel
            Get

                If Standard < 2 Then
                    Return "PSPDc"
                Else
                    Return "PSPD"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Passes the active state on to both commands, so they follow whether this line's view is
        ''' active.
        ''' </summary>
        Public Overrides Property IsActive() As Boolean
            Get
                Return MyBase.IsActive
            End Get
            Set(value As Boolean)
                MyBase.IsActive = value
                _InsertLineSectionCommand.IsActive = value
                _RemoveLineSectionCommand.IsActive = value
            End Set
        End Property

        ''' <summary>
        ''' Written through SetPropertyValue with the undo service. PropertyChanged is raised only
        ''' when that call returns True, which is the pattern every model-backed setter below
        ''' follows.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property CostOfCoordinatedProtection As Double Implements ILineViewModel.CostOfCoordinatedProtection
            Get
                Return _SRLine.CostOfCoordinatedProtection
            End Get
            Set(ByVal value As Double)
                If SetPropertyValue(_SRLine.CostOfCoordinatedProtection, value,
                        Function() CostOfCoordinatedProtection, _UndoService, False) Then
                    RaisePropertyChanged(Function() CostOfCoordinatedProtection)
                End If
            End Set
        End Property

        <Infrastructure.ModelProperty>
        Public Property CostOfServiceProtection As Double Implements ILineViewModel.CostOfServiceProtection
            Get
                Return _SRLine.CostOfServiceProtection
            End Get
            Set(ByVal value As Double)
                If SetPropertyValue(_SRLine.CostOfServiceProtection, value,
                        Function() CostOfServiceProtection, _UndoService, False) Then
                    RaisePropertyChanged(Function() CostOfServiceProtection)
                End If
            End Set
        End Property
#End Region
#Region "Methods"

        ''' <summary>
        ''' Only adds to the end of the model's section list. The matching view model appears when
        ''' LineSections_CollectionChanged handles the resulting Add event.
        ''' </summary>
        Public Sub InsertLineSectionCommandDelegate()

            Dim NewLineSection As SRLineSection = CreateNewlineSection()
            _SRLine.LineSections.Add(NewLineSection)
        End Sub

        ''' <summary>
        ''' Both conditions are evaluated. Insert is allowed only for a selected line under standard
        ''' 2 or higher, so standard 1 gives False even when the line is selected.
        ''' </summary>
        Private Function CanInsertLineSectionCommandDelegate() As Boolean

            Return IsSelected And Standard > 1
        End Function

        ''' <summary>
        ''' Removes from the model only. LineSections_CollectionChanged then drops the view model at
        ''' the same index.
        ''' </summary>
        Private Sub RemoveLineSectionCommandDelegate()

            _SRLine.LineSections.RemoveAt(SelectedSectionIndex)
        End Sub

        ''' <summary>
        ''' Requires more than one section, so this command always leaves at least one section in
        ''' place.
        ''' </summary>
        Private Function CanRemoveLineSectionCommandDelegate() As Boolean

            Return _LineSectionViewModels.Count > 1 And IsSelected
        End Function

        ''' <summary>
        ''' A lookup failure is swallowed, and the caption then keeps the default prefix "Line".
        ''' </summary>
        Private Sub InitaliseResourceStrings()
            Try
                LineViewModel_Line = _ResourceManagerService.GetResourceString("CoreStrings", "LineViewModel_Line")
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Builds one view model per section in model order and records the count. Any exception is
        ''' rethrown, so a factory failure aborts the constructor.
        ''' </summary>
        Private Sub InitLineSectionViewModels()
            Try
                For Each LineSection As SRLineSection In _SRLine.LineSections
                    _LineSectionViewModels.Add(_LineSectionViewModelFactory.CreateLineSectionViewModel(LineSection))
                Next

                _LineSectionCount = _LineSectionViewModels.Count()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private Sub RegisterCommands()
            RegisterInsertLineSectionCommand()
            RegisterRemoveLineSectionCommand()
        End Sub

        ''' <summary>
        ''' Exceptions are swallowed, so a failed unregister does not stop the rest of the project
        ''' close handling.
        ''' </summary>
        Private Sub UnRegisterCommands()
            Try
                _GlobalCommands.RemoveLineSectionCommand.UnregisterCommand(_RemoveLineSectionCommand)
                _GlobalCommands.InsertLineSectionCommand.UnregisterCommand(_InsertLineSectionCommand)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub RegisterRemoveLineSectionCommand()
            Try
                _GlobalCommands.RemoveLineSectionCommand.RegisterCommand(_RemoveLineSectionCommand)
            Catch ex As Exception

            End Try

        End Sub

        Private Sub RegisterInsertLineSectionCommand()
            Try
                _GlobalCommands.InsertLineSectionCommand.RegisterCommand(_InsertLineSectionCommand)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' A single Try covers the line, sections, case and structures subscriptions in that order.
        ''' An exception therefore skips every subscription after the one that failed.
        ''' </summary>
        Private Sub AddEventHandlers()


            Try
                AddHandler _SRLine.PropertyChanged, AddressOf SRLine_PropertyChanged
                AddHandler _SRLine.LineSections.CollectionChanged, AddressOf LineSections_CollectionChanged
                ' A line of no case throws here, after its own handlers are attached.
                AddHandler _SRLine.SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                AddHandler _SRLine.SRCase.Structures.CollectionChanged, AddressOf Structures_CollectionChanged

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' The new section is built for the current standard. Exceptions propagate to the command
        ''' that invoked the insert.
        ''' </summary>
        Private Function CreateNewlineSection() As SRLineSection
            Try
                Return _ModelFactory.CreateLineSection(Standard)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public ReadOnly Property InsertLineSectionCommand() As DelegateCommand Implements ILineViewModel.InsertLineSectionCommand
            Get
                Return _InsertLineSectionCommand
            End Get
        End Property

        Public ReadOnly Property RemoveLineSectionCommand() As DelegateCommand Implements ILineViewModel.RemoveLineSectionCommand
            Get
                Return _RemoveLineSectionCommand
            End Get
        End Property

        ''' <summary>
        ''' Only a LightningProtectionSystem change realigns the SPD indexes. Every case property
        ''' name is then forwarded with the "SRCase." prefix, the same path form the DependsUpon
        ''' attributes use, before validation is re-run.
        ''' </summary>
        Private Sub SRCase_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

            Select Case e.PropertyName
                Case NameOf(SRCase.LightningProtectionSystem)
                    LightningProtectionSystem_Changed()
            End Select

            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)
            ValidateAsync()
        End Sub

        ''' <summary>
        ''' Wraps the mirror update and its undo record in one batch. Only Add and Remove are
        ''' mirrored; for other actions the view models stay as they are.
        ''' </summary>
        Private Sub LineSections_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

            Try
                _UndoService.BeginChangeSetBatch(NameOf(_SRLine.LineSections), True)
                'If the changed event relates to an items being ADDED to the LineSections ObservableCollection object in the
                'underlying model, add a LineSectionViewModel to the LineSectionViewModels ObservableCollection and insert the LineSectionViewModel
                'at the index at which the new LineSection was added (i.e. keep the LineSectionViewModels collection in sequence with the originating
                'LineSection collection).
                If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
                    For Each l As SRLineSection In e.NewItems
                        ' Each new item is inserted at NewStartingIndex, so a single-item Add
                        ' lands at exactly the model's position.
                        _LineSectionViewModels.Insert(e.NewStartingIndex, _LineSectionViewModelFactory.CreateLineSectionViewModel(l))
                    Next
                    'If the changed event relates to an item being removed from the LineSections ObservableCollection object in the
                    'underlying model, remove the corresponding LineSectionViewModela from the LineSectionViewModels ObservableCollection for the ViewModel
                ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
                    For Each l As SRLineSection In e.OldItems
                        ' One RemoveAt per removed item, always at OldStartingIndex. Later entries
                        ' shift down after each removal, so consecutive removed items all come out
                        ' from that position.
                        _LineSectionViewModels.RemoveAt(e.OldStartingIndex)
                    Next
                End If
                ' Recorded inside the batch, so undo treats the collection change and any nested
                ' changes as one step.
                _UndoService.OnCollectionChanged(Me, NameOf(_SRLine.LineSections), _SRLine.LineSections, e)
                _UndoService.EndChangeSetBatch()
            Catch ex As Exception

            End Try
            ' Runs even when the Try failed, because the remove command's check depends on the
            ' section count.
            RemoveLineSectionCommand.RaiseCanExecuteChanged()

        End Sub

        ''' <summary>
        ''' Structures being added or removed changes RemoteStructures and can invalidate the
        ''' connected structure, so the dependent properties are raised and validation runs again.
        ''' </summary>
        Private Sub Structures_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

            RaiseDependentPropertyChangedEvents("SRCase." & NameOf(SRLine.SRCase.Structures))
            ValidateAsync()
        End Sub

        ''' <summary>
        ''' Any model property change is forwarded with the "SRLine." prefix. That reaches
        ''' properties declared as depending on that path, such as ServiceEntranceSpdValues on
        ''' SRLine.CoordinatedSpdSet.
        ''' </summary>
        Private Sub SRLine_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

            RaiseDependentPropertyChangedEvents("SRLine." & e.PropertyName)
            ValidateAsync()
        End Sub


        ''' <summary>
        ''' Realigns both SPD indexes to a new protection level. Protection levels 1 to 4 pair with
        ''' indexes LPS and LPS + 4, levels above 4 are treated like level 4, and 0 and the
        ''' user-defined index are left alone. Each assignment goes through the setters, so PSPDc
        ''' and PSPDe follow, and exceptions are swallowed.
        ''' </summary>
        Private Sub LightningProtectionSystem_Changed()

            Try
                'SRCase.LightningProtectionSystem changed
                Select Case _SRLine.SRCase.LightningProtectionSystem
                    ' Both indexes are reset only when the undo service's BatchMessage equals 1.
                    ' Otherwise they are kept.
                    Case 0
                        'No protection
                        If _UndoService.BatchMessage = 1 Then
                            CoordinatedSpdSet = 0
                            ServiceEntranceSpd = 0
                        End If
                    ' Example with standard 0 (user-defined 9) and LPS 2: a coordinated 3 becomes
                    ' 2, and that setter also moves a service entrance of 1 to 2. A coordinated 6
                    ' is kept, and the service entrance then takes 6.
                    Case 1, 2, 3, 4
                        'some level of protection
                        If CoordinatedSpdSet <> 0 AndAlso CoordinatedSpdSet <> UserDefinedIndex() AndAlso
                            CoordinatedSpdSet <> _SRLine.SRCase.LightningProtectionSystem AndAlso
                            CoordinatedSpdSet <> _SRLine.SRCase.LightningProtectionSystem + 4 Then
                            CoordinatedSpdSet = SRLine.SRCase.LightningProtectionSystem
                        End If
                        ' The service entrance may already have been moved by the
                        ' CoordinatedSpdSet setter above. This step settles it to LPS when
                        ' coordinated is 0 or user-defined, and otherwise to coordinated, unless
                        ' it holds LPS + 4 or the user-defined index.
                        If ServiceEntranceSpd <> UserDefinedIndex() AndAlso ServiceEntranceSpd <> _SRLine.SRCase.LightningProtectionSystem + 4 Then
                            If CoordinatedSpdSet = 0 OrElse CoordinatedSpdSet = UserDefinedIndex() Then
                                ServiceEntranceSpd = _SRLine.SRCase.LightningProtectionSystem
                            Else
                                ServiceEntranceSpd = CoordinatedSpdSet
                            End If
                        End If
                    ' Any level outside 0 to 4 uses the fixed pair 4 and 8. A coordinated 2
                    ' becomes 4, and a service entrance that is not 8 or user-defined follows
                    ' coordinated, or takes 4 when coordinated is 0 or user-defined.
                    Case Else
                        If CoordinatedSpdSet <> 0 AndAlso CoordinatedSpdSet <> UserDefinedIndex() AndAlso CoordinatedSpdSet <> 4 AndAlso CoordinatedSpdSet <> 8 Then
                            CoordinatedSpdSet = 4
                        End If
                        If ServiceEntranceSpd <> UserDefinedIndex() AndAlso ServiceEntranceSpd <> 8 Then
                            If CoordinatedSpdSet = 0 OrElse CoordinatedSpdSet = UserDefinedIndex() Then
                                ServiceEntranceSpd = 4
                            Else
                                ServiceEntranceSpd = CoordinatedSpdSet
                            End If

                        End If
                End Select

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' MonitoredUndo keeps one undo stack per root object, so every object that returns this
        ''' same token records into the same history.
        ''' </summary>
        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            Return _UndoService.UndoToken
        End Function

        ''' <summary>
        ''' Any earlier token is removed first, so repeated calls leave a single subscription.
        ''' Messages arrive on the UI thread. Passing False asks Prism to hold only a weak reference
        ''' to the handler, so the subscription does not keep this view model alive.
        ''' </summary>
        Private Sub SubscribeToProjectCloseEvent()
            Try
                Dim ProjectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()
                If _ProjectCloseEventToken IsNot Nothing Then ProjectCloseEvent.Unsubscribe(_ProjectCloseEventToken)
                _ProjectCloseEventToken = ProjectCloseEvent.Subscribe(AddressOf OnProjectCloseEvent, ThreadOption.UIThread, False)


            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Takes this line's commands out of the global composite commands, then ends the
        ''' subscription using the stored token.
        ''' </summary>
        Private Sub OnProjectCloseEvent(ByVal msg As ProjectCloseEventMessage)
            Try

                UnRegisterCommands()

                Dim ProjectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()
                ProjectCloseEvent.Unsubscribe(_ProjectCloseEventToken)


            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Rebuilt on every read. It holds the case's non-primary structures, with the sentinel
        ''' placed first. If the cached connection is no longer among them, it is put ahead of the
        ''' sentinel so the current choice stays listed. For example, with structures P (primary), A
        ''' and B and a removed C connected, the list is C, None, A, B.
        ''' </summary>
        ReadOnly Property RemoteStructures() As List(Of SRStructure) Implements ILineViewModel.RemoteStructures

            Get
                _RemoteStructures = New List(Of SRStructure)(_SRLine.SRCase.Structures.Where(Function(s) Not s.IsPrimary))

                _RemoteStructures.Insert(0, _NullStructure)
                If _ConnectedRemoteStructure IsNot Nothing AndAlso Not _RemoteStructures.Contains(_ConnectedRemoteStructure) Then _
                    _RemoteStructures.Insert(0, _ConnectedRemoteStructure)
                Return _RemoteStructures
            End Get

        End Property

        ''' <summary>
        ''' The getter fills the cache from the model on first read, using the sentinel when the
        ''' model has no connection. The setter stores -1 for the sentinel and otherwise the
        ''' structure's Index in the model's ConnectedRemoteStructureIndex, then re-runs validation
        ''' so the custom rule below is checked.
        ''' </summary>
        <Infrastructure.ModelProperty>
        <CustomValidation(GetType(LineViewModel), "ConnectedRemoteStructureValidate")>
        Public Property ConnectedRemoteStructure As SRStructure Implements ILineViewModel.ConnectedRemoteStructure
            Get

                If _ConnectedRemoteStructure Is Nothing Then

                    If _SRLine.ConnectedRemoteStructure Is Nothing Then
                        _ConnectedRemoteStructure = _NullStructure

                    Else
                        _ConnectedRemoteStructure = _SRLine.ConnectedRemoteStructure
                    End If

                End If
                Return _ConnectedRemoteStructure
            End Get
            Set(ByVal value As SRStructure)

                If SetPropertyValue(_ConnectedRemoteStructure, value, Function() ConnectedRemoteStructure, _UndoService, False) Then

                    If _ConnectedRemoteStructure Is _NullStructure Then
                        _SRLine.ConnectedRemoteStructureIndex = -1
                    Else
                        _SRLine.ConnectedRemoteStructureIndex = _ConnectedRemoteStructure.Index
                    End If
                    RaisePropertyChanged(Function() ConnectedRemoteStructure)
                    ValidateAsync()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads the property from the validated instance rather than from the value argument.
        ''' Index -1 together with Identification "None" passes as no connection. A primary
        ''' structure fails, and any other Index of -1 fails as a removed structure. An exception,
        ''' such as a Nothing structure, falls through to Success.
        ''' </summary>
        Public Shared Function ConnectedRemoteStructureValidate(ByVal obj As Object, ByVal context As ValidationContext) As ValidationResult

            Try

                Dim ConnectedRemoteStructure = CType(context.ObjectInstance, ILineViewModel).ConnectedRemoteStructure

                If ConnectedRemoteStructure.Index = -1 And ConnectedRemoteStructure.Identification = "None" Then
                    Return ValidationResult.Success
                End If
                If ConnectedRemoteStructure.IsPrimary Then
                    Return New ValidationResult("#Line cannot be connected to primary structure", New List(Of String) From {NameOf(ConnectedRemoteStructure)})

                End If

                If ConnectedRemoteStructure.Index = -1 Then
                    Return New ValidationResult("#The structure has been removed.", New List(Of String) From {NameOf(ConnectedRemoteStructure)})
                End If

                ConnectedRemoteStructure = Nothing

            Catch ex As Exception

            End Try

            Return ValidationResult.Success

        End Function

        ''' <summary>
        ''' Lists the allowed service entrance rows by their position in TableB3. Coordinated 0 or
        ''' user-defined pairs the lightning level with level + 4 plus the user-defined row, and LPS
        ''' 0 allows the whole table. Coordinated 1 to 4 gives that index, that index + 4 and the
        ''' user-defined row, while 5 to 8 gives only that row and the user-defined row. Any other
        ''' value gives an empty list.
        ''' </summary>
        <Infrastructure.ModelProperty>
        <DependsUpon("SRLine.CoordinatedSpdSet")>
        Public ReadOnly Property ServiceEntranceSpdValues() As ObservableCollection(Of SRTableRow) Implements ILineViewModel.ServiceEntranceSpdValues
            Get
                Dim _TableB3 As SRTable = _SRDataRepository.GetSRTable(Standard, "TableB3")
                Dim ProtectionSystem As Integer = _SRLine.SRCase.LightningProtectionSystem

                Select Case CoordinatedSpdSet
                    ' This case is tested first. Under standards whose user-defined index is 5, a
                    ' coordinated value of 5 therefore lands here and never reaches Case 5 below.
                    Case UserDefinedIndex()
                        Select Case ProtectionSystem
                            Case 0
                                ' Returns the table's own row collection itself, where every other
                                ' branch returns a fresh filtered copy.
                                Return _TableB3.SRTableRows
                            Case 1
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 1 Or _TableB3.SRTableRows.IndexOf(r) = 5 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case 2
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 2 Or _TableB3.SRTableRows.IndexOf(r) = 6 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case 3
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 3 Or _TableB3.SRTableRows.IndexOf(r) = 7 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case Else
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 4 Or _TableB3.SRTableRows.IndexOf(r) = 8 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                        End Select

                    Case 0
                        'No protection for coordinated
                        Select Case ProtectionSystem
                            Case 0
                                Return _TableB3.SRTableRows
                            Case 1
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 1 Or _TableB3.SRTableRows.IndexOf(r) = 5 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case 2
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 2 Or _TableB3.SRTableRows.IndexOf(r) = 6 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case 3
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 3 Or _TableB3.SRTableRows.IndexOf(r) = 7 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                            Case Else
                                Return New ObservableCollection(Of SRTableRow)(
                                    _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 4 Or _TableB3.SRTableRows.IndexOf(r) = 8 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                        End Select

                    Case 1
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 1 Or _TableB3.SRTableRows.IndexOf(r) = 5 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 2
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 2 Or _TableB3.SRTableRows.IndexOf(r) = 6 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 3
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 3 Or _TableB3.SRTableRows.IndexOf(r) = 7 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 4
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 4 Or _TableB3.SRTableRows.IndexOf(r) = 8 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 5
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 5 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 6
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 6 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 7
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 7 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 8
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 8 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))

                    Case Else
                        Return New ObservableCollection(Of SRTableRow)
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Always offers row 0 (no SPD) and the user-defined row. LPS 1 to 3 adds rows LPS and LPS
        ''' + 4, other non-zero levels add rows 4 and 8, and LPS 0 returns the whole table. For
        ''' example, standard 0 with LPS 3 offers rows 0, 3, 7 and 9.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public ReadOnly Property CoordinatedSpdSetValues() As ObservableCollection(Of SRTableRow) Implements ILineViewModel.CoordinatedSpdSetValues
            Get
                Dim _TableB3 As SRTable = _SRDataRepository.GetSRTable(Standard, "TableB3")

                Select Case _SRLine.SRCase.LightningProtectionSystem
                    Case 0
                        Return _TableB3.SRTableRows
                    Case 1
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 0 Or _TableB3.SRTableRows.IndexOf(r) = 1 Or _TableB3.SRTableRows.IndexOf(r) = 5 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 2
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 0 Or _TableB3.SRTableRows.IndexOf(r) = 2 Or _TableB3.SRTableRows.IndexOf(r) = 6 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case 3
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 0 Or _TableB3.SRTableRows.IndexOf(r) = 3 Or _TableB3.SRTableRows.IndexOf(r) = 7 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                    Case Else
                        Return New ObservableCollection(Of SRTableRow)(
                            _TableB3.SRTableRows.Where(Function(r) _TableB3.SRTableRows.IndexOf(r) = 0 Or _TableB3.SRTableRows.IndexOf(r) = 4 Or _TableB3.SRTableRows.IndexOf(r) = 8 Or _TableB3.SRTableRows.IndexOf(r) = UserDefinedIndex()))
                End Select

            End Get
        End Property

        ''' <summary>
        ''' True when the coordinated set is the user-defined index, that is 9 under standards 0 and
        ''' 2 and 5 otherwise.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public ReadOnly Property UserDefinedPSPDc() As Boolean Implements ILineViewModel.UserDefinedPSPDc
            Get
                Return CoordinatedSpdSet = UserDefinedIndex()
            End Get

        End Property
        ''' <summary>
        ''' Same test as UserDefinedPSPDc, applied to the service entrance index.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public ReadOnly Property UserDefinedPSPDe() As Boolean Implements ILineViewModel.UserDefinedPSPDe
            Get
                Return ServiceEntranceSpd = UserDefinedIndex()
            End Get

        End Property

        <Infrastructure.ModelProperty>
        Public ReadOnly Property Caption() As String Implements ILineViewModel.Caption
            Get
                If Len(_SRLine.Identification) > 0 Then
                    Return LineViewModel_Line & " " & CStr(_SRLine.LineNo) & " - " & _SRLine.Identification
                Else
                    Return LineViewModel_Line & " " & CStr(_SRLine.LineNo)
                End If
            End Get

        End Property

        ''' <summary>
        ''' Position of the user-defined row in TableB3. Standards 0 and 2 give 9, and any other
        ''' value gives 5. The SPD rules and choice lists above all compare against it.
        ''' </summary>
        Private Function UserDefinedIndex() As Integer

            Select Case Standard
                Case 0, 2
                    Return 9
                Case Else
                    Return 5
            End Select
        End Function
        ''' <summary>
        ''' Written through SetPropertyValue with the undo service, and raised only when that
        ''' returns True.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property ShieldingGroundingAndIsolation As Integer Implements ILineViewModel.ShieldingGroundingAndIsolation
            Get
                Return _SRLine.ShieldingGroundingAndIsolation
            End Get
            Set(ByVal value As Integer)
                If SetPropertyValue(_SRLine.ShieldingGroundingAndIsolation, value,
                        Function() ShieldingGroundingAndIsolation, _UndoService, False) Then
                    RaisePropertyChanged(Function() ShieldingGroundingAndIsolation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads the model value. Writes through this property do not reach the model.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property CLD() As Double Implements ILineViewModel.CLD
            Get
                Return _SRLine.Cld
            End Get
            Set(ByVal value As Double)

            End Set
        End Property
        <Infrastructure.ModelProperty>
        Public Property CLI() As Double Implements ILineViewModel.CLI
            Get
                Return _SRLine.Cli
            End Get
            Set(ByVal value As Double)

            End Set
        End Property

        ''' <summary>
        ''' The model keeps only the row's Index. The value must be a row, because a Nothing that
        ''' differs from the current selection fails when Index is read.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property IncomingLineTypeSelectedItem() As SRTableRow Implements ILineViewModel.IncomingLineTypeSelectedItem
            Get
                Return _IncomingLineTypeSelectedItem
            End Get
            Set(ByVal value As SRTableRow)

                If SetPropertyValue(_IncomingLineTypeSelectedItem, value, Function() IncomingLineTypeSelectedItem, _UndoService, False) Then
                    _SRLine.IncomingLineType = _IncomingLineTypeSelectedItem.Index
                    RaisePropertyChanged(Function() IncomingLineTypeSelectedItem)
                End If

            End Set
        End Property

        Public ReadOnly Property IncomingLineTypeTable() As SRTable Implements ILineViewModel.IncomingLineTypeTable

            Get
                Return _IncomingLineTypeTable

            End Get

        End Property

        ''' <summary>
        ''' Copies both the row's Index and its Value to the model, which is how the UW property
        ''' below gets its value.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property ConnectedEquipmentWithstandSelectedItem() As SRTableRow Implements ILineViewModel.ConnectedEquipmentWithstandSelectedItem
            Get
                Return _ConnectedEquipmentWithstandSelectedItem
            End Get
            Set(ByVal value As SRTableRow)

                If SetPropertyValue(_ConnectedEquipmentWithstandSelectedItem, value, Function() ConnectedEquipmentWithstandSelectedItem, _UndoService, False) Then
                    _SRLine.ConnectedEquipmentWithstand = _ConnectedEquipmentWithstandSelectedItem.Index
                    _SRLine.UW = _ConnectedEquipmentWithstandSelectedItem.Value
                    RaisePropertyChanged(Function() ConnectedEquipmentWithstandSelectedItem)
                End If

            End Set
        End Property
        <Infrastructure.ModelProperty>
        Public ReadOnly Property ConnectedEquipmentWithstandTable() As SRTable Implements ILineViewModel.ConnectedEquipmentWithstandTable
            Get
                Return _ConnectedEquipmentWithstandTable
            End Get
        End Property
        ''' <summary>
        ''' Reflects the model's UW, which the ConnectedEquipmentWithstandSelectedItem setter
        ''' writes. Writes through this property do not reach the model.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property UW() As Double Implements ILineViewModel.UW
            Get
                Return _SRLine.UW
            End Get
            Set(ByVal value As Double)

            End Set
        End Property

        ''' <summary>
        ''' Stores only the row's Index on the model. No value is copied from the row.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property IncomingLineShieldingSelectedItem() As SRTableRow Implements ILineViewModel.IncomingLineShieldingSelectedItem
            Get
                Return _IncomingLineShieldingSelectedItem
            End Get
            Set(ByVal value As SRTableRow)

                If SetPropertyValue(_IncomingLineShieldingSelectedItem, value, Function() IncomingLineShieldingSelectedItem, _UndoService, False) Then
                    _SRLine.IncomingLineShielding = _IncomingLineShieldingSelectedItem.Index
                    RaisePropertyChanged(Function() IncomingLineShieldingSelectedItem)
                End If


            End Set
        End Property

        <Infrastructure.ModelProperty>
        Public ReadOnly Property IncomingLineShieldingTable() As SRTable Implements ILineViewModel.IncomingLineShieldingTable
            Get
                Return _IncomingLineShieldingTable

            End Get
        End Property
        ''' <summary>
        ''' Copies both the row's Index and its Value, so the KS3 property below reflects this
        ''' selection.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property InternalWiringTypeSelectedItem() As SRTableRow Implements ILineViewModel.InternalWiringTypeSelectedItem
            Get
                Return _InternalWiringTypeSelectedItem
            End Get
            Set(ByVal value As SRTableRow)

                If SetPropertyValue(_InternalWiringTypeSelectedItem, value, Function() InternalWiringTypeSelectedItem, _UndoService, False) Then
                    _SRLine.InternalWiringType = _InternalWiringTypeSelectedItem.Index
                    _SRLine.KS3 = _InternalWiringTypeSelectedItem.Value
                    RaisePropertyChanged(Function() InternalWiringTypeSelectedItem)
                End If


            End Set
        End Property


        <Infrastructure.ModelProperty>
        Public ReadOnly Property InternalWiringTypeTable() As SRTable Implements ILineViewModel.InternalWiringTypeTable
            Get
                Return _InternalWiringTypeTable

            End Get
        End Property
        <Infrastructure.ModelProperty>
        Public Property KS3() As Double Implements ILineViewModel.KS3
            Get
                Return _SRLine.KS3
            End Get
            Set(ByVal value As Double)

            End Set
        End Property
        ''' <summary>
        ''' Copies both the row's Index and its Value, so Cdc below reflects this selection.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property LineLocationRelativeToSurroundingsSelectedItem() As SRTableRow Implements ILineViewModel.LineLocationRelativeToSurroundingsSelectedItem
            Get
                Return _LineLocationRelativeToSurroundingsSelectedItem
            End Get
            Set(ByVal value As SRTableRow)

                If SetPropertyValue(_LineLocationRelativeToSurroundingsSelectedItem, value, Function() LineLocationRelativeToSurroundingsSelectedItem, _UndoService, False) Then
                    _SRLine.LocationRelativeToSurroundings = _LineLocationRelativeToSurroundingsSelectedItem.Index
                    _SRLine.Cdc = _LineLocationRelativeToSurroundingsSelectedItem.Value
                    RaisePropertyChanged(Function() LineLocationRelativeToSurroundingsSelectedItem)
                End If


            End Set
        End Property

        <Infrastructure.ModelProperty>
        Public ReadOnly Property LineLocationRelativeToSurroundingsTable() As SRTable Implements ILineViewModel.LineLocationRelativeToSurroundingsTable
            Get
                Return _LineLocationRelativeToSurroundingsTable

            End Get
        End Property

        ''' <summary>
        ''' Reflects the model's Cdc, which the location selection writes. Writes through this
        ''' property do not reach the model.
        ''' </summary>
        <Infrastructure.ModelProperty>
        Public Property Cdc As Double Implements ILineViewModel.Cdc
            Get
                Return _SRLine.Cdc
            End Get
            Set(ByVal value As Double)

            End Set
        End Property

        ''' <summary>
        ''' Read from the line's case on each access, so it requires the line to have a case.
        ''' </summary>
        Public ReadOnly Property ConsiderR4 As Boolean Implements ILineViewModel.ConsiderR4
            Get
                Return _SRLine.SRCase.ConsiderR4
            End Get
        End Property
#End Region

    End Class

End Namespace
