' Backs one open project in the application region: the project arrives as the "PROJECT"
' navigation parameter, one case view model is built per case, and later additions and removals in
' the project's case collection are mirrored into that list in the same order and recorded with
' the undo service. The save, save as, close, insert, remove and duplicate commands are added to
' the shared global commands in the constructor and removed again when navigation leaves. Dirty
' state compares the undo stack count with the count stored after the last successful save.
' Leaving the view first asks the user to save when dirty, then tears down handlers, regions and
' undo history.
Imports StrikeRisk.Infrastructure
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Helpers
Imports StrikeRisk.BusinessObjects.Serialization
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Modules.Core.Factories
Imports System.Collections.ObjectModel
Imports StrikeRisk.Resources.Enums
Imports Prism.Commands
Imports Prism.Regions
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.BaseClasses
Imports Prism.Events

Namespace ViewModels

    ''' <summary>
    ''' Implements ISupportsUndo so the undo service can find the undo root for changes made here.
    ''' Implements the Prism navigation interfaces so that opening and closing a project happen
    ''' through region navigation rather than direct calls.
    ''' </summary>
    Public Class ProjectViewModel : Inherits ViewModelBase

        Implements IProjectViewModel, MonitoredUndo.ISupportsUndo, INavigationAware, IConfirmNavigationRequest, IRegionMemberLifetime

#Region " Declarations "

        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _GlobalCommands As IGlobalCommands
        Private ReadOnly _ModelFactory As IModelFactory
        Private ReadOnly _CaseViewModelFactory As ICaseViewModelFactory
        Private ReadOnly _UndoService As IUndoService
        Private ReadOnly _RegionManager As IRegionManager
        Private ReadOnly _ProjectXmlSerializer As IProjectXmlSerializer
        Private ReadOnly _MessageBoxService As IMessageBoxService
        Private ReadOnly _SaveFileDialogService As ISaveFileDialogService
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _MRUService As IMRUService
        Private ReadOnly _SettingsService As Interfaces.ISettingsService

        ''' <summary>
        ''' The commands are created as field initialisers, so they already exist when the
        ''' constructor passes them to RegisterCommands. Their CanExecute delegates are only
        ''' re-evaluated when RaiseCanExecuteChanged is called on them.
        ''' </summary>
        Private ReadOnly _SaveCommand As New DelegateCommand(AddressOf SaveProjectCommandDelegate, AddressOf CanSaveProjectCommandDelegate)
        Private ReadOnly _SaveAsCommand As New DelegateCommand(AddressOf SaveProjectAsCommandDelegate, AddressOf CanSaveProjectAsCommandDelegate)
        Private ReadOnly _CloseCommand As New DelegateCommand(AddressOf CloseProjectCommandDelegate, AddressOf CanCloseProjectCommandDelegate)
        Private ReadOnly _InsertCaseCommand As New DelegateCommand(AddressOf InsertCaseCommandDelegate, AddressOf CanInsertCaseCommandDelegate)
        Private ReadOnly _RemoveCaseCommand As New DelegateCommand(AddressOf RemoveCaseCommandDelegate, AddressOf CanRemoveCaseCommandDelegate)
        Private ReadOnly _DuplicateCaseCommand As New DelegateCommand(AddressOf DuplicateCaseCommandDelegate, AddressOf CanDuplicateCaseCommandDelegate)

        ''' <summary>
        ''' Stays Nothing from construction until OnNavigatedTo reads the navigation parameter, so
        ''' the save and close checks report False before then.
        ''' </summary>
        Private _SRProject As SRProject
        ''' <summary>
        ''' Index shared by _SRProject.Cases and _CaseViewModels, which the collection handler keeps
        ''' in the same order; the setter treats -1 as no selection.
        ''' </summary>
        Private _SelectedIndex As Int32
        ''' <summary>
        ''' Counter for default case names. It starts at the number of cases loaded and is increased
        ''' for each new case but never decreased, so numbering keeps rising after removals.
        ''' </summary>
        Private _CaseCount As Int32
        ''' <summary>
        ''' Undo stack count captured after the last successful save. The starting value 0 makes a
        ''' freshly loaded project with an empty undo stack count as clean.
        ''' </summary>
        Private _StoredUndoCount As Integer
        ''' <summary>
        ''' Holds one view model per project case, at the same index as its case.
        ''' </summary>
        Private ReadOnly _CaseViewModels As New ObservableCollection(Of ICaseViewModel)

        ''' <summary>
        ''' Localised texts loaded once by InitaliseResourceStrings in the constructor.
        ''' </summary>
        Private _SaveFileDialogTitle As String
        Private _SaveFileDialogFilter As String
        Private _ProjectViewModel_Save As String
        Private _ProjectViewModel_SaveChanges As String
        Private _ProjectViewModel_CopyOf As String

        ''' <summary>
        ''' Child region manager created from the main one and exposed through ScopedRegionManager,
        ''' so nested regions of this project view are kept apart from the application's regions.
        ''' </summary>
        Private ReadOnly _ScopedRegionManager As IRegionManager
        Private ReadOnly _Container As Unity.IUnityContainer

#End Region ' Declarations

#Region " Constructor "

        Public Sub New(ByVal EventAggregator As IEventAggregator,
                       ByVal GlobalCommands As IGlobalCommands,
                       ByVal ModelFactory As IModelFactory,
                       ByVal CaseViewModelFactory As ICaseViewModelFactory,
                       ByVal UndoService As IUndoService,
                       ByVal RegionManager As IRegionManager,
                       ByVal ProjectXmlSerializer As IProjectXmlSerializer,
                       ByVal MessageBoxService As IMessageBoxService,
                       ByVal SaveFileDialogService As ISaveFileDialogService,
                       ByVal ResourceManagerService As IResourceManagerService,
                       ByVal MRUService As IMRUService,
                       ByVal SettingsService As Interfaces.ISettingsService,
                       ByVal Container As Unity.IUnityContainer)
            _Container = Container
            ' Services
            _EventAggregator = EventAggregator
            _GlobalCommands = GlobalCommands
            _ModelFactory = ModelFactory
            _CaseViewModelFactory = CaseViewModelFactory
            _UndoService = UndoService
            _RegionManager = RegionManager
            _ProjectXmlSerializer = ProjectXmlSerializer
            _MessageBoxService = MessageBoxService
            _SaveFileDialogService = SaveFileDialogService
            _ResourceManagerService = ResourceManagerService
            _MRUService = MRUService
            _SettingsService = SettingsService

            ' Created once per view model; because KeepAlive is False and IsNavigationTarget is
            ' False, each opened project gets its own instance and its own scoped manager.
            _ScopedRegionManager = _RegionManager.CreateRegionManager()

            InitaliseResourceStrings()

            ' Registration adds the local commands to the shared global commands. They do not
            ' respond to hotkeys until OnNavigatedTo marks them active.
            RegisterCommands()

        End Sub

#End Region ' Constructor

#Region " Public Properties "

        Public ReadOnly Property CaseViewModels As ObservableCollection(Of ICaseViewModel) Implements IProjectViewModel.CaseViewModels
            Get
                Return _CaseViewModels
            End Get
        End Property

        ''' <summary>
        ''' The new value goes through SetPropertyValue together with the undo service. The
        ''' follow-up steps run only when that call returns True.
        ''' </summary>
        Public Property SelectedIndex As Integer Implements IProjectViewModel.SelectedIndex
            Get
                Return _SelectedIndex
            End Get
            Set(ByVal value As Integer)

                ' The old index must be captured before SetPropertyValue overwrites the field,
                ' otherwise the previously selected case view model could not be deactivated.
                Dim aOldindex As Integer = _SelectedIndex

                If SetPropertyValue(Of Integer)(_SelectedIndex, value, Function() Me.SelectedIndex, _UndoService) = True Then

                    ' For example, moving from 2 to 0 deactivates view model 2. View model 0 then
                    ' becomes active only if this project view model is itself active, and
                    ' CaseSelected is published with Cases(0).
                    TryUpdateCaseViewModelActivationStatus(aOldindex, False)
                    TryUpdateCaseViewModelActivationStatus(_SelectedIndex, MyBase.IsActive)

                    ' With -1 no case is published as selected.
                    If _SelectedIndex > -1 Then PublishCaseSelectedEvent(_SRProject.Cases(_SelectedIndex))

                    ' Raise property changed so that properties like SelectedCase are updated
                    RaisePropertyChanged(Function() Me.SelectedIndex)

                End If

            End Set
        End Property

        ''' <summary>
        ''' Ignores indices outside 0 to Count-1, such as -1 or an index past the end right after a
        ''' removal, and discards any exception raised by the activation helper.
        ''' </summary>
        Private Sub TryUpdateCaseViewModelActivationStatus(ByVal index As Integer,
                                                           ByVal Status As Boolean)
            Try

                If _CaseViewModels.Count > index Then

                    If index > -1 Then

                        ActivationHelper.UpdateActivationStatus(_CaseViewModels(index), Status)

                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Stored through the settings service rather than in the project; it is persisted when
        ''' DoClose calls _SettingsService.Save.
        ''' </summary>
        Public Property CasesRegionWidth As String
            Get
                Return _SettingsService.CasesRegionWidth
            End Get
            Set(ByVal value As String)
                _SettingsService.CasesRegionWidth = value
            End Set
        End Property

        Public ReadOnly Property SRProject As SRProject Implements IProjectViewModel.SRProject
            Get
                Return _SRProject
            End Get
        End Property

#End Region ' Public Properties

#Region " Commands "

#Region " Close Command "

        ''' <summary>
        ''' Only asks the application region to show HomeView. The real close happens through
        ''' ConfirmNavigationRequest, which may refuse, and then OnNavigatedFrom, which runs
        ''' DoClose.
        ''' </summary>
        Public Sub CloseProjectCommandDelegate()


            If CanCloseProjectCommandDelegate() Then


                Try
                    _RegionManager.RequestNavigate("ApplicationRegion", "HomeView")
                Catch ex As Exception

                    ' If the first request throws, up to ten more attempts follow, each after
                    ' pumping the dispatcher. The loop stops at the first attempt that does not
                    ' throw.
                    For i = 1 To 10
                        If NavigationProblemWorkaround() Then Exit For
                    Next

                End Try

            End If

        End Sub

        ''' <summary>
        ''' Returns True when the navigation request completed without an exception and False
        ''' otherwise.
        ''' </summary>
        Private Function NavigationProblemWorkaround() As Boolean

            Try
                DoEvents()
                _RegionManager.RequestNavigate("ApplicationRegion", "HomeView")
                Return True
            Catch ex As Exception
                Return False
            End Try


        End Function

        ''' <summary>
        ''' Queues ExitFrame at Background priority and pushes a nested frame. The call therefore
        ''' returns only after queued dispatcher work of higher priority has run.
        ''' </summary>
        Public Sub DoEvents()
            Dim frame As New System.Windows.Threading.DispatcherFrame()

            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(
                System.Windows.Threading.DispatcherPriority.Background,
                New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrame), frame)
            System.Windows.Threading.Dispatcher.PushFrame(frame)
        End Sub

        ''' <summary>
        ''' Setting Continue to False ends the frame pushed by DoEvents, letting PushFrame return.
        ''' </summary>
        Public Function ExitFrame(ByVal f As Object) As Object
            CType(f, System.Windows.Threading.DispatcherFrame).Continue = False

            Return Nothing
        End Function
        Private Sub ContinueCloseProjectCommandDelegate()

        End Sub

        ''' <summary>
        ''' Close is available once a project has been loaded by OnNavigatedTo.
        ''' </summary>
        Public Function CanCloseProjectCommandDelegate() As Boolean
            Return Not IsNothing(_SRProject)
        End Function

#End Region ' Close Command

#Region " Save Command "

        ''' <summary>
        ''' A project with a rooted path is written back to that path. A project with any other
        ''' path, such as an empty or relative one, goes through Save As so the user chooses a
        ''' location.
        ''' </summary>
        Public Sub SaveProjectCommandDelegate()

            Try

                If CanSaveProjectCommandDelegate() Then

                    If System.IO.Path.IsPathRooted(_SRProject.Path) Then

                        ' When serialization fails, the undo count is not stored, so IsDirty stays
                        ' True and CanClose keeps prompting.
                        If SerializeProject(_SRProject, _SRProject.Path) Then

                            ' Store Undo count for use with Dirty Property so we know if we have any changes or not
                            StoreUndoCount()

                            PublishSaveProjectEvent(_SRProject)

                        End If

                    Else

                        SaveProjectAsCommandDelegate()

                    End If

                End If

            Catch ex As Exception
                ' Error saving Project
            End Try

        End Sub

        ''' <summary>
        ''' Enabled once a project has been loaded.
        ''' </summary>
        Public Function CanSaveProjectCommandDelegate() As Boolean
            Return Not IsNothing(_SRProject)
        End Function

#End Region ' Save Command

#Region " Save As Command "

        ''' <summary>
        ''' Shows the save dialog with the current file name as the default. The project is written
        ''' and its path updated only when a usable path comes back.
        ''' </summary>
        Public Sub SaveProjectAsCommandDelegate()

            Try

                If CanSaveProjectAsCommandDelegate() Then

                    Dim path As String = _SaveFileDialogService.Show(_SaveFileDialogTitle, _SaveFileDialogFilter, System.IO.Path.GetFileName(_SRProject.Path))

                    ' An empty result, which includes a cancelled dialog, ends here. So does any
                    ' file name or directory part that shares a character with the platform's
                    ' invalid file name or path characters.
                    If Len(path) = 0 OrElse
                        System.IO.Path.GetFileName(path).Intersect(System.IO.Path.GetInvalidFileNameChars()).Any OrElse
                        System.IO.Path.GetDirectoryName(path).Intersect(System.IO.Path.GetInvalidPathChars()).Any Then
                        ' Invalid file chosen, do not proceed.
                        Exit Sub
                    End If

                    If SerializeProject(_SRProject, path) Then

                        ' The path is replaced only after a successful write, so a failed write
                        ' keeps the previous location.
                        _SRProject.Path = path

                        ' The saved file is added to the most recently used list.
                        _MRUService.AddMRUItem(path)

                        ' Store Undo count for use with Dirty Property so we know if we have any changes or not
                        StoreUndoCount()

                        ' Publish the save project as Event
                        PublishSaveProjectAsEvent(_SRProject)

                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

        Private Function CanSaveProjectAsCommandDelegate() As Boolean
            Return Not IsNothing(_SRProject)
        End Function

#End Region ' Save As Command

#Region " Insert Case Command "

        ''' <summary>
        ''' Only appends the new case to the project. Cases_CollectionChanged then creates the
        ''' matching view model, records the undo entry and refreshes the remove and duplicate
        ''' commands.
        ''' </summary>
        Private Sub InsertCaseCommandDelegate()
            Try

                ' Create a new Enviroment Case
                Dim sRCase As SRCase = CreateNewCase()

                ' Add the case to the Project
                _SRProject.Cases.Add(sRCase)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Always enabled.
        ''' </summary>
        Private Function CanInsertCaseCommandDelegate() As Boolean
            Return True
        End Function

#End Region ' Insert Case Command

#Region " Duplicate Case Command "

        ''' <summary>
        ''' Clones the selected case and appends the clone at the end of the project. Its name
        ''' becomes the localised copy prefix, a space and the original name, for example the prefix
        ''' followed by " Case2".
        ''' </summary>
        Private Sub DuplicateCaseCommandDelegate()

            Try

                ' Clone the Enviroment Case
                Dim sRCase As SRCase = CType(_SRProject.Cases(SelectedIndex).Clone(), SRCase)

                ' Change the Case Name to Copy of X
                sRCase.CaseName = _ProjectViewModel_CopyOf & Space(1) & sRCase.CaseName

                ' Add the new case to the Project
                _SRProject.Cases.Add(sRCase)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Duplicating needs a selected case, so at least one case must exist.
        ''' </summary>
        Private Function CanDuplicateCaseCommandDelegate() As Boolean
            Return _SRProject.Cases.Count > 0
        End Function

#End Region ' Duplicate Case Command

#Region " Remove Case Command "

        ''' <summary>
        ''' Requires two or more cases, so removal through this command never leaves the project
        ''' with no case.
        ''' </summary>
        Private Function CanRemoveCaseCommandDelegate() As Boolean
            Return _SRProject.Cases.Count > 1
        End Function

        ''' <summary>
        ''' The selection is moved off the case before it is removed from the project. CanRemove
        ''' requires at least two cases, so another case always exists to select. When a later case
        ''' is removed, for example index 2, selection moves to 1, and that case keeps its index
        ''' after the removal. When case 0 is removed, the case selected at 1 moves down to 0.
        ''' </summary>
        Private Sub RemoveCaseCommandDelegate()

            If CanRemoveCaseCommandDelegate() Then

                ' Get current selected index
                Dim aSelectedIndex As Integer = SelectedIndex

                If aSelectedIndex = 0 Then

                    ' Set selected index to 1 so that a non-zero case 
                    ' is in view after the selected case has been removed from the Project
                    SelectedIndex = 1

                Else

                    ' Update selected index to one less
                    ' This is a fix because when the Case is removed from the Project
                    ' The SelectedCase set to CaseViewModels.First...causing the first index (0)
                    SelectedIndex = aSelectedIndex - 1

                End If

                ' Remove the case from the Project
                _SRProject.Cases.RemoveAt(aSelectedIndex)
                ' After case 0 is removed, the case that was at index 1 has shifted to 0. Setting
                ' 0 while the stored index is still 1 counts as a change, so that case is
                ' activated again and published as selected.
                If aSelectedIndex = 0 Then SelectedIndex = 0

            End If

        End Sub

#End Region ' Remove Case Command

#End Region ' Commands

#Region " Private Methods "

        ''' <summary>
        ''' Snapshot that IsDirty compares against. Called only after a successful write.
        ''' </summary>
        Private Sub StoreUndoCount()
            Try

                _StoredUndoCount = _UndoService.UndoStack.Count

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Turns any exception from the serializer into False, so callers only need to test the
        ''' result.
        ''' </summary>
        Private Function SerializeProject(ByVal Project As SRProject,
                                          ByVal path As String)

            Try

                Return _ProjectXmlSerializer.Serialize(Project, path)

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' If the stored value cannot be converted to SR_STANDARD, BS_EN_STD is used
        ''' instead.
        ''' </summary>
        Private ReadOnly Property Standard As SR_STANDARD
            Get
                Try
                    Return CType(_SRProject.Standard, SR_STANDARD)
                Catch ex As Exception
                    Return SR_STANDARD.BS_EN_STD
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Makes bound controls re-query all six commands. OnNavigatedTo calls it once the project
        ''' is set, because five of the checks depend on it.
        ''' </summary>
        Private Sub RaiseCanExecuteChanged()

            ' Commands
            _SaveCommand.RaiseCanExecuteChanged()
            _SaveAsCommand.RaiseCanExecuteChanged()
            _CloseCommand.RaiseCanExecuteChanged()
            _InsertCaseCommand.RaiseCanExecuteChanged()
            _RemoveCaseCommand.RaiseCanExecuteChanged()
            _DuplicateCaseCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>
        ''' Each local command is added to the global command of the same name. Any failure is
        ''' discarded, leaving the remaining commands unregistered.
        ''' </summary>
        Private Sub RegisterCommands()

            Try

                'Register Commands
                _GlobalCommands.CloseCommand.RegisterCommand(_CloseCommand)
                _GlobalCommands.SaveCommand.RegisterCommand(_SaveCommand)
                _GlobalCommands.SaveAsCommand.RegisterCommand(_SaveAsCommand)
                _GlobalCommands.InsertCaseCommand.RegisterCommand(_InsertCaseCommand)
                _GlobalCommands.RemoveCaseCommand.RegisterCommand(_RemoveCaseCommand)
                _GlobalCommands.DuplicateCaseCommand.RegisterCommand(_DuplicateCaseCommand)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Mirrors RegisterCommands. Called from DoClose so that a closed project no longer
        ''' receives the global commands.
        ''' </summary>
        Private Sub UnRegisterCommands()

            Try

                ' UnRegister Commands
                _GlobalCommands.CloseCommand.UnregisterCommand(_CloseCommand)
                _GlobalCommands.SaveCommand.UnregisterCommand(_SaveCommand)
                _GlobalCommands.SaveAsCommand.UnregisterCommand(_SaveAsCommand)
                _GlobalCommands.InsertCaseCommand.UnregisterCommand(_InsertCaseCommand)
                _GlobalCommands.RemoveCaseCommand.UnregisterCommand(_RemoveCaseCommand)
                _GlobalCommands.DuplicateCaseCommand.UnregisterCommand(_DuplicateCaseCommand)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Called with True from OnNavigatedTo.
        ''' </summary>
        Private Sub UpdateCommandsIsActive(ByVal IsActive As Boolean)

            Try

                ' Update commands IsActive so that these comands
                ' reply to global keyboard hotkeys and gestures
                _CloseCommand.IsActive = IsActive
                _SaveCommand.IsActive = IsActive
                _SaveAsCommand.IsActive = IsActive
                _InsertCaseCommand.IsActive = IsActive
                _RemoveCaseCommand.IsActive = IsActive
                _DuplicateCaseCommand.IsActive = IsActive

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' The counter is raised before the name is built. With three loaded cases, the first
        ''' insert gets the localised case text followed by 4.
        ''' </summary>
        Private Function GetCaseName() As String

            Try

                _CaseCount += 1
                Return _ResourceManagerService.GetResourceString("CoreStrings", "ProjectViewModel_Case") & _CaseCount

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' The factory builds the case for the project's standard, using the fallback described on
        ''' Standard. Any error, including one rethrown from GetCaseName, yields Nothing.
        ''' </summary>
        Private Function CreateNewCase() As SRCase

            Try

                Dim NewCase As SRCase = _ModelFactory.CreateCase(Me.Standard)

                ' Set the Case Name to Case X
                NewCase.CaseName = GetCaseName()

                Return NewCase

            Catch ex As Exception

                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Builds view models in project order so each index matches its case. It also starts the
        ''' name counter at the number of cases loaded.
        ''' </summary>
        Private Sub InitaliseCaseViewModels()

            Try

                For Each aCase In _SRProject.Cases

                    ' Create a new Case View Model
                    _CaseViewModels.Add(_CaseViewModelFactory.CreateCaseViewModel(aCase))

                Next

                ' Store the Case Count
                _CaseCount = _CaseViewModels.Count

            Catch ex As Exception

                Throw ex

            End Try

        End Sub

        ''' <summary>
        ''' Detaches the handler added by AddHandlers, so changes to the project's cases after
        ''' closing are no longer mirrored or recorded.
        ''' </summary>
        Private Sub RemoveHandlers()

            Try

                RemoveHandler _SRProject.Cases.CollectionChanged, AddressOf Cases_CollectionChanged

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Attached after the initial view models are built, so only later changes to the cases are
        ''' mirrored and recorded for undo.
        ''' </summary>
        Private Sub AddHandlers()

            Try

                ' Add the CollectionChanged Handler to the Project Cases Collection
                AddHandler _SRProject.Cases.CollectionChanged, AddressOf Cases_CollectionChanged

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' This helper and the other Publish helpers below discard any exception raised while
        ''' publishing. The calling save, close or selection step therefore carries on.
        ''' </summary>
        Private Sub PublishProjectCloseEvent(ByVal Project As SRProject)

            Try
                _EventAggregator.GetEvent(Of ProjectCloseEvent).Publish(New ProjectCloseEventMessage(Project))
            Catch ex As Exception

            End Try

        End Sub

        Private Sub PublishSaveProjectEvent(ByVal Project As SRProject)

            Try

                _EventAggregator.GetEvent(Of SaveProjectEvent).Publish(New SaveProjectEventMessage(Project))

            Catch ex As Exception

            End Try

        End Sub

        Private Sub PublishSaveProjectAsEvent(ByVal Project As SRProject)

            Try

                _EventAggregator.GetEvent(Of SaveProjectAsEvent).Publish(New SaveProjectAsEventMessage(Project))

            Catch ex As Exception

            End Try

        End Sub

        Private Sub PublishCaseAddedEvent(ByVal SRCase As SRCase)
            Try

                _EventAggregator.GetEvent(Of CaseAddedEvent).Publish(New CaseAddedEventMessage(SRCase))

            Catch ex As Exception

            End Try
        End Sub

        Private Sub PublishCaseRemovedEvent(ByVal SRCase As SRCase)
            Try

                _EventAggregator.GetEvent(Of CaseRemovedEvent).Publish(New CaseRemovedEventMessage(SRCase))

            Catch ex As Exception

            End Try
        End Sub

        Private Sub PublishCaseSelectedEvent(ByVal SRCase As SRCase)
            Try

                _EventAggregator.GetEvent(Of CaseSelectedEvent).Publish(New CaseSelectedEventMessage(SRCase))

            Catch ex As Exception

            End Try
        End Sub

#Region " Inialise Resources "

        ''' <summary>
        ''' Any failure leaves the remaining texts as Nothing.
        ''' </summary>
        Private Sub InitaliseResourceStrings()

            Try

                _SaveFileDialogTitle = _ResourceManagerService.GetResourceString("CoreStrings", "SaveFileDialogTitle")
                _SaveFileDialogFilter = _ResourceManagerService.GetResourceString("CoreStrings", "SaveFileDialogFilter")
                _ProjectViewModel_Save = _ResourceManagerService.GetResourceString("CoreStrings", "ProjectViewModel_Save")
                _ProjectViewModel_SaveChanges = _ResourceManagerService.GetResourceString("CoreStrings", "ProjectViewModel_SaveChanges")
                _ProjectViewModel_CopyOf = _ResourceManagerService.GetResourceString("CoreStrings", "_ProjectViewModel_CopyOf")

            Catch ex As Exception

            End Try
        End Sub

#End Region ' Inialise Resources

#End Region ' Private Methods

#Region " Event Handlers "

        ''' <summary>
        ''' Differences in either direction count. For example, after a save at count 5, two undos
        ''' give 3 and the project is dirty; redoing both returns to 5 and it is clean. An error
        ''' reading the stack reports dirty, so the user is still asked to save.
        ''' </summary>
        Private ReadOnly Property IsDirty As Boolean
            Get

                Try
                    ' Return true to force a save 
                    ' If the stored undo count is greater than
                    ' or less than the current undo count
                    Return Not (_StoredUndoCount = _UndoService.UndoStack.Count)
                Catch ex As Exception

                    Return True

                End Try

            End Get
        End Property

        ''' <summary>
        ''' Keeps _CaseViewModels in step with the project's cases and records each change in one
        ''' undo batch named "Cases".
        ''' </summary>
        Private Sub Cases_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

            Try

                _UndoService.BeginChangeSetBatch("Cases", True)

                If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add Then

                    ' Each view model is inserted at NewStartingIndex so it lands at the same
                    ' position as its case; for insert and duplicate that is the end of the list.
                    For Each aCase As SRCase In e.NewItems

                        ' Create a new Case View Model
                        _CaseViewModels.Insert(e.NewStartingIndex, _CaseViewModelFactory.CreateCaseViewModel(aCase))

                    Next


                ElseIf e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Remove Then

                    ' The view model at OldStartingIndex is deactivated before it is removed, so a
                    ' removed case does not stay active.
                    For Each aCase As SRCase In e.OldItems

                        ' Remove the Case View Model 
                        ' This will happen if the user hits the remove Case button
                        ' or they right click the Case in the Case Brower and select 
                        ' the Remove Case From Project

                        ActivationHelper.UpdateActivationStatus(_CaseViewModels(e.OldStartingIndex), False)

                        _CaseViewModels.RemoveAt(e.OldStartingIndex)

                    Next

                End If

                ' The collection change is recorded within the batch. When the batch ends, the
                ' undo stack changes, so an insert or removal makes IsDirty True.
                _UndoService.OnCollectionChanged(Me, "Cases", _SRProject.Cases, e)
                _UndoService.EndChangeSetBatch()

                ' Whether remove and duplicate are available depends on the case count, which has
                ' just changed.
                _RemoveCaseCommand.RaiseCanExecuteChanged()
                _DuplicateCaseCommand.RaiseCanExecuteChanged()

            Catch ex As Exception

            End Try

        End Sub

#End Region ' Event Handlers

#Region " Navigation Aware "

#Region " MonitoredUndo.ISupportsUndo "

        ''' <summary>
        ''' Return the 'root' object which you want to use with items from
        ''' '_UndoService.CurrentChangeSet'. The contents of undo tokens
        ''' depend on the nature of the data being changed. It is up to
        ''' you to specify an approprate undo root.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetUndoRoot() As Object Implements MonitoredUndo.ISupportsUndo.GetUndoRoot
            ' The undo service's token serves as the root that keys this project's undo stack.
            Return _UndoService.UndoToken
        End Function

#End Region ' MonitoredUndo.ISupportsUndo

#Region " Prism.Regions.INavigationAware "

        ''' <summary>
        ''' Returning False means navigating to this view always creates a new view model rather
        ''' than reusing this one.
        ''' </summary>
        Public Function IsNavigationTarget(ByVal navigationContext As Prism.Regions.NavigationContext) As Boolean Implements Prism.Regions.INavigationAware.IsNavigationTarget
            Return False
        End Function

        ''' <summary>
        ''' Runs only after ConfirmNavigationRequest has allowed leaving, so DoClose can tear
        ''' everything down without asking again.
        ''' </summary>
        Public Sub OnNavigatedFrom(ByVal navigationContext As Prism.Regions.NavigationContext) Implements Prism.Regions.INavigationAware.OnNavigatedFrom
            Try

                DoClose()

            Catch ex As Exception

                Throw ex

            End Try

        End Sub

        ''' <summary>
        ''' Handlers and commands are detached first, so the teardown steps that follow are not
        ''' recorded or routed. The three regions are removed by name so the next project view can
        ''' register them again. Settings, including CasesRegionWidth, are saved, and the undo
        ''' history is cleared so the next project starts from an empty stack.
        ''' </summary>
        Private Sub DoClose()

            Try

                RemoveHandlers()

                UnRegisterCommands()

                ' Remove the Regions from the Region Manager
                _RegionManager.Regions.Remove("CasesRegion")
                _RegionManager.Regions.Remove("SummaryRegion")
                _RegionManager.Regions.Remove("DetailsRegion")

                PublishProjectCloseEvent(_SRProject)

                _SettingsService.Save()


                _UndoService.Clear()

            Catch ex As Exception

                Throw ex

            End Try

        End Sub

        ''' <summary>
        ''' The order matters: the project is read, its view models are built, and only then is the
        ''' collection handler attached. After that the commands are activated and re-queried now
        ''' that _SRProject is set.
        ''' </summary>
        Public Sub OnNavigatedTo(ByVal navigationContext As Prism.Regions.NavigationContext) Implements Prism.Regions.INavigationAware.OnNavigatedTo

            Try

                ' Store the SRProject instance from the Regions Navigation Parameters
                _SRProject = CType(navigationContext.Parameters("PROJECT"), SRProject)

                InitaliseCaseViewModels()

                ' Add Collection Changed Handler for the Cases collection inside the Project object
                AddHandlers()

                ' Update commands is active 
                ' so they reply to global key-board shortcuts
                UpdateCommandsIsActive(True)

                RaiseCanExecuteChanged()

            Catch ex As Exception

                Throw ex

            End Try

        End Sub

#End Region ' Prism.Regions.INavigationAware

#Region " Prism.Regions.IConfirmNavigationRequest "

        ''' <summary>
        ''' A clean project closes at once. A dirty one asks Yes, No or Cancel: Cancel keeps it
        ''' open, No closes without saving, and Yes saves and closes only if the project is clean
        ''' afterwards. For example, cancelling the Save As dialog stores no undo count, so the
        ''' project stays open.
        ''' </summary>
        Private Function CanClose() As Boolean

            Try

                'Check the undo stack (not a method I thought I'd have to call)
                If IsDirty Then
                    'Changes have taken place in this project
                    'Ask the user whether they want to save any changes

                    Select Case _MessageBoxService.Show(_ProjectViewModel_SaveChanges, _ProjectViewModel_Save, GenericMessageBoxButton.YesNoCancel)
                        Case GenericMessageBoxResult.Cancel
                            Return False
                        Case GenericMessageBoxResult.Yes

                            SaveProjectCommandDelegate()

                            'If the save command failed (user cancel, error etc)
                            'They wish to save, but don't navigate away
                            If IsDirty Then
                                Return False
                            End If

                            Return True
                        Case Else
                            'They don't wish to save, navigate away
                            Return True
                    End Select
                Else
                    Return True
                End If

            Catch ex As Exception

                Throw ex

            End Try

        End Function


        ''' <summary>
        ''' Passing False to the callback cancels the navigation and keeps the project open; True
        ''' lets OnNavigatedFrom run.
        ''' </summary>
        Public Sub ConfirmNavigationRequest(ByVal navigationContext As Prism.Regions.NavigationContext, ByVal continuationCallback As System.Action(Of Boolean)) Implements Prism.Regions.IConfirmNavigationRequest.ConfirmNavigationRequest

            Try

                Dim result As Boolean = CanClose()

                continuationCallback(result)

            Catch ex As Exception

                Throw ex

            End Try

        End Sub

#End Region ' Prism.Regions.IConfirmNavigationRequest

#Region " Prism.Regions.IRegionMemberLifetime "

        Public ReadOnly Property KeepAlive() As Boolean Implements Prism.Regions.IRegionMemberLifetime.KeepAlive
            Get
                ' Let the Region Manager know we don't want to stay active
                Return False
            End Get
        End Property


#End Region ' Prism.Regions.IRegionMemberLifetime

#End Region ' Navigation Aware

#Region " Overrides "

        ''' <summary>
        ''' Whenever the project view becomes active or inactive, the selected case view model is
        ''' switched along with it. Only the selected case is ever active, and only while its
        ''' project is.
        ''' </summary>
        Public Overrides Property IsActive As Boolean
            Get
                Return MyBase.IsActive
            End Get
            Set(ByVal value As Boolean)

                Try

                    ' This will raise the ActiveChanged Event and store the state in _IsActive
                    MyBase.IsActive = value

                    TryUpdateCaseViewModelActivationStatus(SelectedIndex, value)

                Catch ex As Exception

                End Try

            End Set
        End Property

#End Region ' Overrides


#Region " IProjectViewModel Implementation "

        ''' <summary>
        ''' Returns current selected case model
        ''' </summary>
        Public ReadOnly Property SelectedCase As SRCase Implements IProjectViewModel.SelectedCase
            Get
                ' When no project is loaded or the index is out of range, the exception is
                ' discarded and the getter returns Nothing.
                Try
                    ' Return the case selected in the ListView
                    Return _SRProject.Cases(SelectedIndex)

                Catch ex As Exception

                End Try
            End Get

        End Property

        ''' <summary>
        ''' Returns the child region manager created in the constructor.
        ''' </summary>
        Public ReadOnly Property ScopedRegionManager As IRegionManager Implements IProjectViewModel.ScopedRegionManager
            Get
                Return _ScopedRegionManager
            End Get
        End Property

#End Region 'IProjectViewModel Implementation

    End Class

End Namespace
