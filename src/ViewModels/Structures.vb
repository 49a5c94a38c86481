' Presents the structures of one SRCase for editing and records every edit with an undo service.
' StructuresViewModel wraps the case's Structures collection and builds one StructureViewModel per
' structure through a factory. It then mirrors later adds and removes on the model collection into
' its own list, reporting each change to the undo service as one batch. It registers its insert
' and remove commands with global commands when constructed and unregisters them when a project
' close event arrives. StructureViewModel wraps a single SRStructure, records old and new values
' before writing each edit, and derives Cd from a selected table row in the same way that the
' outer class derives KS1.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Input
Imports MonitoredUndo
Imports Prism.Commands
Imports Prism.Events
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.DAL
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Resources.Enums

Namespace ViewModels

    ''' <summary>
    ''' Keeps _StructureViewModels aligned index-for-index with _SRCase.Structures; insert, remove
    ''' and selection logic all depend on that alignment.
    ''' </summary>
    Public Class StructuresViewModel

        Inherits ViewModelBase

        Implements IStructuresViewModel, ISupportsUndo

#Region " Fields "

        Private ReadOnly _SRCase As SRCase
        Private ReadOnly _StructureViewModelFactory As IStructureViewModelFactory
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _GlobalCommands As IGlobalCommands
        Private ReadOnly _ModelFactory As IModelFactory
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _EventAggregator As IEventAggregator
        ''' <summary>
        ''' Within this class it is filled in the constructor and afterwards changed only by
        ''' Structures_CollectionChanged, so position i holds the view model for structure i of the
        ''' case.
        ''' </summary>
        Private ReadOnly _StructureViewModels As New ObservableCollection(Of IStructureViewModel)
        Private _IsSelected As Boolean
        Private _SelectedIndex As Integer

        Private ReadOnly _InsertStructureCommand As New DelegateCommand(AddressOf InsertStructureCommandDelegate, AddressOf CanInsertStructureCommandDelegate)
        Private ReadOnly _RemoveStructureCommand As New DelegateCommand(AddressOf RemoveStructureCommandDelegate, AddressOf CanRemoveStructureCommandDelegate)
        Private _StructureCount As Integer
        Private ReadOnly _MeshWidthApplyCommand As DelegateCommand = New DelegateCommand(AddressOf MeshWidthApplyCommandDelegate, AddressOf CanMeshWidthApplyCommandDelegate)
        ''' <summary>
        ''' Row list for the case's shield setting, loaded once for the current standard;
        ''' _StructureShieldSelectedItem below starts at the row whose position equals the stored
        ''' StructureShieldValue.
        ''' </summary>
        Private ReadOnly _StructureShieldTable As SRTable
        Private _StructureShieldSelectedItem As SRTableRow
        ''' <summary>
        ''' Kept so that the same subscription can be removed on re-subscribing or when the project
        ''' closes.
        ''' </summary>
        Private _ProjectCloseEventToken As SubscriptionToken

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Commands are registered first. The view model list is then built from the structures
        ''' already in the case before the CollectionChanged handler is attached, so the handler
        ''' only has to mirror changes made after that point.
        ''' </summary>
        Public Sub New(ByVal SRCase As SRCase,
                       ByVal StructureViewModelFactory As IStructureViewModelFactory,
                       ByVal UndoService As IUndoService,
                       ByVal GlobalCommands As IGlobalCommands,
                       ByVal ModelFactory As IModelFactory,
                       ByVal ResourceManagerService As IResourceManagerService,
                       ByVal EventAggregator As IEventAggregator,
                       ByVal SRDataRepository As ISRDataRepository)

            Me._SRCase = SRCase
            Me._StructureViewModelFactory = StructureViewModelFactory
            Me._UndoService = UndoService
            Me._GlobalCommands = GlobalCommands
            Me._ModelFactory = ModelFactory
            Me._ResourceManagerService = ResourceManagerService
            Me._EventAggregator = EventAggregator

            RegisterCommands()
            InitStructureViewModels()
            AddEventHandlers()
            SubscribeToProjectCloseEvent()

            ' The repository table is looked up by the integer value of Standard.
            Me._StructureShieldTable = SRDataRepository.GetSRTable(CInt(Me.Standard), "StructureShieldValues")

            If (Not _StructureShieldTable Is Nothing) Then
                ' StructureShieldValue is used as a position in SRTableRows, matching the setter,
                ' which stores the chosen row's Index back into it. With no table, the selection
                ' stays Nothing.
                _StructureShieldSelectedItem = _StructureShieldTable.SRTableRows(_SRCase.StructureShieldValue)
            End If
        End Sub

#End Region

#Region " Properties "

        Public Property MeshWidth As Integer Implements IStructuresViewModel.MeshWidth
            Get
                Return Me._SRCase.MeshWidth
            End Get
            Set
                ' The selected-item setters pass True and then call EndChangeSetBatch themselves;
                ' this one passes False and closes no batch. The notification fires only when
                ' SetPropertyValue reports a change.
                If SetPropertyValue(Me._SRCase.MeshWidth, Value, Function() MeshWidth, _UndoService, False) Then
                    RaisePropertyChanged(Function() MeshWidth)
                End If
            End Set
        End Property

        Public ReadOnly Property StructureViewModels As ObservableCollection(Of IStructureViewModel) Implements IStructuresViewModel.StructureViewModels
            Get
                Return _StructureViewModels
            End Get
        End Property

        Public ReadOnly Property InsertStructureCommand As DelegateCommand Implements IStructuresViewModel.InsertStructureCommand
            Get
                Return Me._InsertStructureCommand
            End Get
        End Property

        Public ReadOnly Property RemoveStructureCommand As DelegateCommand Implements IStructuresViewModel.RemoveStructureCommand
            Get
                Return Me._RemoveStructureCommand
            End Get
        End Property

        Public Property IsSelected As Boolean Implements IStructuresViewModel.IsSelected
            Get
                Return Me._IsSelected
            End Get
            Set
                ' No change check - we need to always be able to toggle
                ' the insert/remove commands on and off so we can use
                ' the enabled property for the command.  With a check
                ' the button on selecting structure again does not enable
                ' after executing the command.
                Me._IsSelected = Value
                _InsertStructureCommand.RaiseCanExecuteChanged()
                _RemoveStructureCommand.RaiseCanExecuteChanged()
            End Set
        End Property

        Public Property SelectedIndex As Integer Implements IStructuresViewModel.SelectedIndex
            Get
                Return Me._SelectedIndex
            End Get
            Set
                ' An unchanged index records no undo entry. OnChanging runs before the field is
                ' written, so the undo service captures both the old and the new index.
                If Me._SelectedIndex <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.SelectedIndex), Me._SelectedIndex, Value)
                    Me._SelectedIndex = Value
                    RaisePropertyChanged(NameOf(Me.SelectedIndex))
                    ' The remove command depends on the selected index, because the primary
                    ' structure can't be removed.
                    RemoveStructureCommand.RaiseCanExecuteChanged()
                End If
            End Set
        End Property

#End Region

#Region " Command Methods "

        ''' <summary>
        ''' Adding to the model collection is enough: Structures_CollectionChanged then builds the
        ''' matching view model and records the add for undo.
        ''' </summary>
        Public Sub InsertStructureCommandDelegate()

            Dim SRStructure As SRStructure = CreateNewStructure()

            Me._SRCase.Structures.Add(SRStructure)
        End Sub

        ''' <summary>
        ''' Insert and remove are both disabled while the structures view is not selected; the
        ''' IsSelected setter re-raises CanExecuteChanged for both.
        ''' </summary>
        Public Function CanInsertStructureCommandDelegate() As Boolean

            Return IsSelected

        End Function

        Public Sub RemoveStructureCommandDelegate()

            Try
                ' The view model list is updated by the CollectionChanged handler, not here.
                ' RemoveAt throws for any index outside 0 to Count-1.
                Me._SRCase.Structures.RemoveAt(Me.SelectedIndex)
            Catch ex As Exception
                'Handle invalid selected index without representing error to user
            End Try

        End Sub

        Public Function CanRemoveStructureCommandDelegate() As Boolean

            ' Worked example: with PrimaryStructureIndex 0 and IsSelected True, SelectedIndex 0
            ' gives False and SelectedIndex 2 gives True. When IsSelected is False, the result is
            ' False either way.
            If Me._SRCase.PrimaryStructureIndex = Me.SelectedIndex And IsSelected Then
                Return False
            End If

            Return Me.IsSelected
        End Function
#End Region

#Region "Methods"

        Private Sub AddEventHandlers()

            ' 'CollectionChanged' event handler

            Try
                ' Attached to the model collection rather than to the view list, so changes made
                ' through the Structures property or by the undo service also reach the handler.
                AddHandler Me._SRCase.Structures.CollectionChanged, AddressOf Me.Structures_CollectionChanged
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' The BS_EN_STD fallback is also what CreateNewStructure passes to the factory in that
        ''' case.
        ''' </summary>
        Private ReadOnly Property Standard As SR_STANDARD
            Get
                Try
                    Return CType(_SRCase.SRProject.Standard, SR_STANDARD)
                Catch ex As Exception
                    ' Any failure reading the project's standard gives BS_EN_STD.
                    Return SR_STANDARD.BS_EN_STD
                End Try

            End Get
        End Property

        Private Sub InitStructureViewModels()

            Try
                ' Builds one view model per existing structure in model order, which sets up the
                ' alignment that the CollectionChanged handler maintains.
                For Each SRStructure As SRStructure In _SRCase.Structures
                    _StructureViewModels.Add(_StructureViewModelFactory.CreateStructureViewModel(SRStructure))
                Next
                _StructureCount = _StructureViewModels.Count
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Registered once in the constructor and unregistered only by OnProjectCloseEvent.
        ''' </summary>
        Private Sub RegisterCommands()

            RegisterInsertStructureCommand()
            RegisterRemoveStructureCommand()

        End Sub

        Private Sub UnRegisterCommands()
            Try
                ' Removes this instance's commands from the global commands, so the view of a
                ' closed project no longer answers the global insert and remove actions. Any
                ' failure is ignored.
                _GlobalCommands.InsertStructureCommand.UnregisterCommand(_InsertStructureCommand)
                _GlobalCommands.RemoveStructureCommand.UnregisterCommand(_RemoveStructureCommand)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub RegisterInsertStructureCommand()
            Try
                ' Adds this instance's command to the shared global insert command so that the
                ' global command can route to it.
                _GlobalCommands.InsertStructureCommand.RegisterCommand(_InsertStructureCommand)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub RegisterRemoveStructureCommand()
            Try
                _GlobalCommands.RemoveStructureCommand.RegisterCommand(_RemoveStructureCommand)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The factory builds the structure for the current Standard; if the factory throws,
        ''' Nothing is returned.
        ''' </summary>
        Private Function CreateNewStructure() As SRStructure

            Try
                Return _ModelFactory.CreateStructure(Me.Standard)
            Catch ex As Exception
            End Try

            Return Nothing

        End Function

#End Region

#Region "Event Handlers"

        Private Sub Structures_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

            ' Need to monitor CollectionChanged and project corresponding changes to the 
            ' UndoService, StructureViewModels collection and raise property changed for 
            ' dependent properties.

            ' Could not hook into CollectionChanged event for SRCase.Structures directly 
            ' within the MonitoredUndo framework so had to resort to binding the event directly
            ' to the VM collection.  This subverts the framework to some extent so care is 
            ' required to ensure that corresponding objects are manipulated in both 
            ' collections in line with what the framework would normally do. 

            Try
                ' One undo batch covers the whole collection change. The Finally block closes it
                ' even if a step below throws, so the view list update and the undo service's
                ' collection record stay grouped as one undo step.
                _UndoService.BeginChangeSetBatch("Structures", True)

                ' Only Add and Remove are mirrored into the view list; any other action leaves the
                ' list untouched but is still passed to the undo service.
                If (e.Action = NotifyCollectionChangedAction.Add) Then
                    For Each SRStructure As SRStructure In e.NewItems
                        ' Inserting at the model's starting index keeps view model i matched to
                        ' structure i. For example, adding after three structures gives
                        ' NewStartingIndex 3, and the new view model goes to position 3.
                        _StructureViewModels.Insert(e.NewStartingIndex, _StructureViewModelFactory.CreateStructureViewModel(SRStructure))
                    Next

                ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
                    For Each SRStructure As SRStructure In e.OldItems
                        ' Each pass removes at the same index because the later items shift down.
                        ' Removing two items starting at index 1 deletes view positions 1 and 2.
                        _StructureViewModels.RemoveAt(e.OldStartingIndex)
                    Next

                End If

                'Let the undo service know about collection manipulation
                _UndoService.OnCollectionChanged(Me, "Structures", _SRCase.Structures, e)

            Catch ex As Exception
            Finally
                _UndoService.EndChangeSetBatch()
            End Try

            ' Re-evaluated outside the Try, so it runs after every change, including one whose
            ' handling failed; adds and removes change which structure sits at SelectedIndex.
            RemoveStructureCommand.RaiseCanExecuteChanged()

        End Sub

        Private Sub SubscribeToProjectCloseEvent()
            Try
                Dim projectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()

                ' Any earlier subscription is removed first, so calling this again still leaves a
                ' single subscription.
                If Not _ProjectCloseEventToken Is Nothing Then
                    projectCloseEvent.Unsubscribe(_ProjectCloseEventToken)
                End If

                ' The handler runs on the UI thread. Passing False for
                ' keepSubscriberReferenceAlive makes the aggregator hold only a weak reference, so
                ' the subscription alone does not keep this view model alive.
                _ProjectCloseEventToken = projectCloseEvent.Subscribe(AddressOf OnProjectCloseEvent, ThreadOption.UIThread, False)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub OnProjectCloseEvent(msg As ProjectCloseEventMessage)
            Try
                ' Unregisters the commands first, then drops this instance's own subscription so
                ' that later close events skip it.
                UnRegisterCommands()
                Dim projectCloseEvent As ProjectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()

                projectCloseEvent.Unsubscribe(_ProjectCloseEventToken)
            Catch ex As Exception
            End Try
        End Sub

        Public Overrides Property IsActive As Boolean
            Get
                Return MyBase.IsActive
            End Get
            Set(value As Boolean)
                MyBase.IsActive = value
                ' The activity flag is copied to both registered structure commands so that the
                ' global commands they belong to can see whether this view is active.
                ' MeshWidthApplyCommand is not registered and is not updated.
                _InsertStructureCommand.IsActive = value
                _RemoveStructureCommand.IsActive = value

            End Set
        End Property

#End Region

#Region " IStructureModel implementation "

        ''' <summary>
        ''' Returns the live model collection, so changes made through it reach
        ''' Structures_CollectionChanged like any other change.
        ''' </summary>
        Public ReadOnly Property Structures As ObservableCollection(Of SRStructure) Implements IStructuresViewModel.Structures
            Get
                Return _SRCase.Structures
            End Get
        End Property

        Private _PrimaryStructure As SRStructure
        Public Property PrimaryStructure As SRStructure Implements IStructuresViewModel.PrimaryStructure
            Get
                ' Read from the model on first access and cached; later reads return the cached
                ' value, which the setter below keeps current.
                If IsNothing(_PrimaryStructure) Then
                    _PrimaryStructure = _SRCase.PrimaryStructure
                End If

                Return _PrimaryStructure
            End Get
            Set(value As SRStructure)
                ' On a change, the structure's Index is written to PrimaryStructureIndex, which
                ' CanRemoveStructureCommandDelegate compares with SelectedIndex to keep the
                ' primary structure from being removed.
                If SetPropertyValue(_PrimaryStructure, value, Function() PrimaryStructure, _UndoService, False) Then
                    'Store model property to enable changing of bound VM property
                    _SRCase.PrimaryStructureIndex = _PrimaryStructure.Index
                    RaisePropertyChanged(Function() PrimaryStructure)
                End If
            End Set
        End Property

        Public ReadOnly Property MeshWidthApplyCommand As ICommand Implements IStructuresViewModel.MeshWidthApplyCommand
            Get
                Return _MeshWidthApplyCommand
            End Get
        End Property

        Public Sub MeshWidthApplyCommandDelegate()
            ' Worked example: a MeshWidth of 5 gives KS1 = 5 * 0.0012 = 0.006. The value is
            ' assigned through the KS1 setter, so it is recorded for undo and raises its
            ' notification.
            KS1 = MeshWidth * 0.0012
        End Sub

        Public Function CanMeshWidthApplyCommandDelegate() As Boolean
            Return True
        End Function

        Public Property KS1 As Double Implements IStructuresViewModel.KS1
            Get
                Return Me._SRCase.KS1
            End Get
            Set
                ' KS1 is written here, by MeshWidthApplyCommandDelegate and by the shield
                ' selection setter; every path goes through SetPropertyValue, so every write is
                ' undoable.
                If SetPropertyValue(Me._SRCase.KS1, Value, Function() KS1, _UndoService, False) Then
                    RaisePropertyChanged(Function() KS1)
                End If
            End Set
        End Property

        ''' <summary>
        ''' SetPropertyValue is called with True, so the new row, the stored StructureShieldValue
        ''' and the KS1 update below form one undo step, which EndChangeSetBatch then closes.
        ''' </summary>
        Public Property StructureShieldSelectedItem As SRTableRow Implements IStructuresViewModel.StructureShieldSelectedItem
            Get
                Return _StructureShieldSelectedItem
            End Get
            Set(value As SRTableRow)
                'Update view model and extend undo batch
                If SetPropertyValue(_StructureShieldSelectedItem, value, Function() StructureShieldSelectedItem, _UndoService, True) Then
                    'Store model property to enable changing of bound VM property
                    _SRCase.StructureShieldValue = _StructureShieldSelectedItem.Index
                    ' During undo or redo, KS1 is not recomputed from the row. Replaying the row
                    ' change therefore records no fresh KS1 change, and KS1 is left to the undo
                    ' service, which recorded its earlier change.
                    If Not _UndoService.IsUndoingOrRedoing Then
                        ' For example, picking a row whose Value is 0.5 sets KS1 to 0.5, replacing
                        ' any value set earlier from MeshWidth.
                        KS1 = _StructureShieldSelectedItem.Value
                    End If
                    _UndoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() StructureShieldSelectedItem)
                End If
            End Set
        End Property

        Public ReadOnly Property StructureShieldTable As SRTable Implements IStructuresViewModel.StructureShieldTable
            Get
                Return _StructureShieldTable
            End Get
        End Property

#End Region

#Region "ISupportsUndo implementation"

        ''' <summary>
        ''' The same undo service is injected into both classes, so returning its token from each
        ''' makes their changes share one MonitoredUndo root and history.
        ''' </summary>
        Public Function GetUndoRoot() As Object Implements MonitoredUndo.ISupportsUndo.GetUndoRoot
            Return _UndoService.UndoToken
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Created through the factory for each SRStructure. Every edit is written straight to the
    ''' wrapped model after being recorded with the undo service.
    ''' </summary>
    Public Class StructureViewModel

        Inherits ViewModelBase

        Implements IStructureViewModel, ISupportsUndo

#Region " Fields "

        Private ReadOnly _SRStructure As SRStructure
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _SRDataRepository As ISRDataRepository
        Private _IsSelected As Boolean
        Private ReadOnly _LocationRelativeToSurroundingsTable As SRTable
        Private _LocationRelativeToSurroundingsSelectedItem As SRTableRow

#End Region

#Region " Constructor "

        Public Sub New(ByVal SRStructure As SRStructure, ByVal UndoService As IUndoService, ByVal ResourceManagerService As IResourceManagerService, ByVal SRDataRepository As ISRDataRepository)

            Me._SRStructure = SRStructure
            Me._UndoService = UndoService
            Me._ResourceManagerService = ResourceManagerService
            Me._SRDataRepository = SRDataRepository

            ' The handler forwards model property changes as notifications prefixed with
            ' "SRStructure." before the table lookup runs.
            Addhandlers()
            InitaliseResourceStrings()

            ' Standard here is already an Integer and is 0 when the project's standard can't be
            ' read.
            Me._LocationRelativeToSurroundingsTable = _SRDataRepository.GetSRTable(Me.Standard, "LocationRelativeToSurroundings")

            If (Not _LocationRelativeToSurroundingsTable Is Nothing) Then
                ' As in the outer class, the stored LocationRelativeToSurroundings value is used
                ' as a row position, and the setter writes a row Index back into it.
                _LocationRelativeToSurroundingsSelectedItem = _LocationRelativeToSurroundingsTable.SRTableRows(_SRStructure.LocationRelativeToSurroundings)
            End If

        End Sub

#End Region

#Region " Properties "

        Public Property Dimension1 As Double Implements IStructureViewModel.Dimension1
            Get
                Return Me._SRStructure.Dimension1
            End Get
            Set
                ' Every setter in this region except IsSelected follows this pattern: an equal
                ' value is skipped so no empty undo entry is made, OnChanging records the old and
                ' new values before the model is written, and the notification follows.
                If Me._SRStructure.Dimension1 <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.Dimension1), Me._SRStructure.Dimension1, Value)
                    Me._SRStructure.Dimension1 = Value
                    RaisePropertyChanged(NameOf(Me.Dimension1))
                End If
            End Set
        End Property

        Public Property Dimension2 As Double Implements IStructureViewModel.Dimension2
            Get
                Return Me._SRStructure.Dimension2
            End Get
            Set
                If Me._SRStructure.Dimension2 <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.Dimension2), Me._SRStructure.Dimension2, Value)
                    Me._SRStructure.Dimension2 = Value
                    RaisePropertyChanged(NameOf(Me.Dimension2))
                End If
            End Set
        End Property

        Public Property Dimension3 As Double Implements IStructureViewModel.Dimension3
            Get
                Return Me._SRStructure.Dimension3
            End Get
            Set
                If Me._SRStructure.Dimension3 <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.Dimension3), Me._SRStructure.Dimension3, Value)
                    Me._SRStructure.Dimension3 = Value
                    RaisePropertyChanged(NameOf(Me.Dimension3))
                End If
            End Set
        End Property

        Public Property Dimension4 As Double Implements IStructureViewModel.Dimension4
            Get
                Return Me._SRStructure.Dimension4
            End Get
            Set
                If Me._SRStructure.Dimension4 <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.Dimension4), Me._SRStructure.Dimension4, Value)
                    Me._SRStructure.Dimension4 = Value
                    RaisePropertyChanged(NameOf(Me.Dimension4))
                End If
            End Set
        End Property

        Public Property Identification As String Implements IStructureViewModel.Identification
            Get
                Return Me._SRStructure.Identification
            End Get
            Set
                ' VB string <> treats Nothing and an empty string as equal, so switching between
                ' them records nothing.
                If Me._SRStructure.Identification <> Value Then
                    Me._UndoService.OnChanging(Me, NameOf(Me.Identification), Me._SRStructure.Identification, Value)
                    Me._SRStructure.Identification = Value
                    RaisePropertyChanged(NameOf(Me.Identification))
                End If
            End Set
        End Property

        Public Property ShapeValue As Integer Implements IStructureViewModel.ShapeValue

            Get
                Return Me._SRStructure.Shape
            End Get
            Set
                If Me._SRStructure.Shape <> Value Then
                    ' The value is stored in the model's Shape field, but the undo entry is
                    ' recorded under the view model name ShapeValue.
                    Me._UndoService.OnChanging(Me, NameOf(Me.ShapeValue), Me._SRStructure.Shape, Value)
                    Me._SRStructure.Shape = Value
                    RaisePropertyChanged(NameOf(Me.ShapeValue))
                End If
            End Set
        End Property

        Public Property IsSelected As Boolean Implements IStructureViewModel.IsSelected

            Get
                Return Me._IsSelected
            End Get
            Set(value As Boolean)
                If Me._IsSelected <> value Then
                    Me._IsSelected = value
                End If
            End Set

        End Property

#End Region

#Region " ISupportUndo implementation "

        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            Return Me._UndoService.UndoToken
        End Function

#End Region

#Region " IStructureViewModel implementation "

        ''' <summary>
        ''' The member is Friend, so code outside this assembly reaches the wrapped model only
        ''' through the IStructureViewModel interface.
        ''' </summary>
        Friend ReadOnly Property SRStructure As SRStructure Implements IStructureViewModel.SRStructure
            Get
                Return Me._SRStructure
            End Get
        End Property

        Public ReadOnly Property Standard As Integer Implements IStructureViewModel.Standard
            Get
                Try
                    Return _SRStructure.SRCase.SRProject.Standard
                Catch ex As Exception
                    ' Any failure along the SRCase and SRProject chain, such as a Nothing link,
                    ' gives 0, which CdLabel then treats like standard 0.
                    Return 0
                End Try

            End Get
        End Property
        Public ReadOnly Property CdLabel As String Implements IStructureViewModel.CdLabel
            Get
                ' Worked example: standard 1 with a primary structure gives "Cdb"; standard 2 with
                ' a non-primary structure gives "CDJ".
                Select Case Standard
                    Case 0, 1
                        If _SRStructure.IsPrimary Then
                            Return "Cdb"
                        Else
                            Return "Cda"
                        End If

                    Case Else
                        If _SRStructure.IsPrimary Then
                            Return "CD"
                        Else
                            Return "CDJ"
                        End If

                End Select

            End Get
        End Property


#End Region

#Region "Methods"

        'The same as other structures tab
        Dim StructureViewModel_Structure As String = "Structure"
        Private Sub InitaliseResourceStrings()
            Try
                ' If the lookup fails, the field keeps its default text, which Caption uses.
                StructureViewModel_Structure = _ResourceManagerService.GetResourceString("CoreStrings", "StructureViewModel_Structure")
            Catch ex As Exception
            End Try

        End Sub

        Private Sub Addhandlers()

            Try
                AddHandler _SRStructure.PropertyChanged, AddressOf SRStructure_PropertyChanged
            Catch ex As Exception
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' For example, a change to the model's Identification is raised as
        ''' "SRStructure.Identification", so properties registered as depending on that path
        ''' refresh.
        ''' </summary>
        Private Sub SRStructure_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            'Raise "fully-qualified" event - this will update dependent property of guide properties.
            RaiseDependentPropertyChangedEvents("SRStructure." & e.PropertyName)
        End Sub

#End Region

#Region " IStructureModel implementation "

        Public ReadOnly Property Caption As String Implements IStructureViewModel.Caption
            Get
                ' Len returns 0 for both Nothing and an empty string, so either one falls back to
                ' the numbered caption; StructureNo 2 gives "Structure 2" with the default text.
                If Len(_SRStructure.Identification) > 0 Then
                    Return _SRStructure.Identification
                End If

                Return StructureViewModel_Structure & " " & _SRStructure.StructureNo

            End Get
        End Property

        Public Property LocationRelativeToSurroundingsSelectedItem As SRTableRow Implements IStructureViewModel.LocationRelativeToSurroundingsSelectedItem
            Get
                Return _LocationRelativeToSurroundingsSelectedItem
            End Get
            Set(value As SRTableRow)
                ' Same pattern as the shield selection in the outer class: the new row, the stored
                ' index and the Cd update below form one undo step that EndChangeSetBatch closes.
                If SetPropertyValue(_LocationRelativeToSurroundingsSelectedItem, value, Function() LocationRelativeToSurroundingsSelectedItem, _UndoService, True) Then
                    'Store model property to enable changing of bound VM property
                    _SRStructure.LocationRelativeToSurroundings = _LocationRelativeToSurroundingsSelectedItem.Index

                    If Not _UndoService.IsUndoingOrRedoing Then
                        ' Skipped during undo or redo so that replaying the row doesn't record a
                        ' new Cd change. For example, a row with Value 1.5 sets Cd to 1.5.
                        Cd = _LocationRelativeToSurroundingsSelectedItem.Value
                    End If


                    _UndoService.EndChangeSetBatch()
                    RaisePropertyChanged(Function() LocationRelativeToSurroundingsSelectedItem)
                End If
            End Set
        End Property

        Public ReadOnly Property LocationRelativeToSurroundingsTable As SRTable Implements IStructureViewModel.LocationRelativeToSurroundingsTable
            Get
                Return _LocationRelativeToSurroundingsTable
            End Get
        End Property

        Public Property Cd As Double Implements IStructureViewModel.Cd
            Get
                Return _SRStructure.Cd
            End Get
            Set(value As Double)
                ' Cd is written both from here and from the location row setter above; both paths
                ' go through SetPropertyValue and are recorded for undo.
                If SetPropertyValue(_SRStructure.Cd, value, Function() Cd, _UndoService, False) Then
                    RaisePropertyChanged(Function() Cd)
                End If
            End Set
        End Property

#End Region

    End Class


End Namespace
