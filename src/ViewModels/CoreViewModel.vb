Imports System.ComponentModel
Imports Prism.Events
Imports Prism.Regions
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Serialization
Imports StrikeRisk.DAL
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Modules.Core.Helpers
Imports StrikeRisk.Resources.Enums

Namespace ViewModels
Public Class CoreViewModel
    Inherits ViewModelBase
    Implements ICoreViewModel

    Private ReadOnly _GlobalCommands As IGlobalCommands
    Private ReadOnly _EventAggregator As IEventAggregator
    Private ReadOnly _ModelFactory As IModelFactory
    Private ReadOnly _RegionManager As IRegionManager
    Private ReadOnly _UndoService As IUndoService
    Private ReadOnly _OpenFileDialogService As IOpenFileDialogService
    Private ReadOnly _ResourceManagerService As IResourceManagerService
    Private ReadOnly _ProjectXmlSerializer As IProjectXmlSerializer
    Private ReadOnly _SR1ProjectXmlSerializer As ISR1ProjectXmlSerializer
    Private ReadOnly _SR1CaseXmlSerializer As ISR1CaseXmlSerializer
    Private ReadOnly _SRDataRepository As ISRDataRepository
    Private ReadOnly _MRUService As IMRUService
    Private ReadOnly _SettingsService As Interfaces.ISettingsService
    Private ReadOnly _MessageBoxService As IMessageBoxService
    Private ReadOnly _LicenseService As ILicenseService2

#Region " RELAY COMMAND DECLARATIONS "
    Private ReadOnly _OpenCommand As New Prism.Commands.DelegateCommand(AddressOf OpenProjectCommandDelegate, AddressOf CanOpenProjectCommandDelegate)
    Private ReadOnly _NewCommand As New Prism.Commands.DelegateCommand(Of String)(AddressOf NewProjectCommandDelegate, AddressOf CanNewProjectCommandDelegate)
    Private ReadOnly _ShutdownCommand As New Prism.Commands.DelegateCommand(Of CancelEventArgs)(AddressOf ShutdownCommandDelegate, AddressOf CanShutdownCommandDelegate)
    Private ReadOnly _UndoCommand As New Prism.Commands.DelegateCommand(AddressOf UndoCommandDelegate, AddressOf CanUndoCommandDelegate)
    Private ReadOnly _RedoCommand As New Prism.Commands.DelegateCommand(AddressOf RedoCommandDelegate, AddressOf CanRedoCommandDelegate)
    Private ReadOnly _AboutCommand As New Prism.Commands.DelegateCommand(AddressOf AboutCommandDelegate, AddressOf CanAboutCommandDelegate)
    Private ReadOnly _OptionsCommand As New Prism.Commands.DelegateCommand(AddressOf OptionsCommandDelegate, AddressOf CanOptionsCommandDelegate)
#End Region

    Private _ProjectCount As Integer
    Private _CanShutDown As Boolean
    Private _OpenFileDialogTitle As String
    Private _OpenFileDialogFilter As String
    Private _FileNotFoundCaption As String
    Private _FileNotFoundMessage As String
    Private _ErrorOpeningMessage As String
    Private _ErrorOpeningCaption As String

    Public Sub New(ByVal GlobalCommands As IGlobalCommands,
                    ByVal EventAggregator As IEventAggregator,
                    ByVal ModelFactory As IModelFactory,
                    ByVal RegionManager As IRegionManager,
                    ByVal UndoService As IUndoService,
                    ByVal OpenFileDialogService As IOpenFileDialogService,
                    ByVal ResourceManagerService As IResourceManagerService,
                    ByVal ProjectXmlSerializer As IProjectXmlSerializer,
                    ByVal SR1ProjectXmlSerializer As ISR1ProjectXmlSerializer,
                    ByVal SR1CaseXmlSerializer As ISR1CaseXmlSerializer,
                    ByVal SRDataRepository As ISRDataRepository,
                    ByVal MRUService As IMRUService,
                    ByVal SettingsService As Interfaces.ISettingsService,
                    ByVal MessageBoxService As IMessageBoxService,
                    ByVal LicenseService As ILicenseService2)
        MyBase.New()
        _GlobalCommands = GlobalCommands
        _EventAggregator = EventAggregator
        _ModelFactory = ModelFactory
        _RegionManager = RegionManager
        _UndoService = UndoService
        _OpenFileDialogService = OpenFileDialogService
        _ResourceManagerService = ResourceManagerService
        _ProjectXmlSerializer = ProjectXmlSerializer
        _SR1ProjectXmlSerializer = SR1ProjectXmlSerializer
        _SR1CaseXmlSerializer = SR1CaseXmlSerializer
        _SRDataRepository = SRDataRepository
        _MRUService = MRUService
        _SettingsService = SettingsService
        _MessageBoxService = MessageBoxService
        _LicenseService = LicenseService
        ' Resource strings are loaded first so that the message texts exist before any command can
        ' run. If loading fails, the error is swallowed and the texts stay Nothing.
        InitaliseResourceStrings()
        RegisterCommands()
        AddEventHandlers()
        ' Marks the five core commands active for any composite command that tracks activity.
        UpdateCommandsIsActive(True)
    End Sub

    ''' <summary>
    ''' Attempt to open the requested sample project. If successfull the project is cleaned,
    ''' navigated to and published as a new project.
    ''' </summary>
    ''' <param name="fileToOpen"></param>
    ''' <remarks></remarks>
    Public Sub TrySampleProject(ByVal fileToOpen As String) Implements ICoreViewModel.TrySampleProject
        Try
            ' Open can always run, so this check passes every time as long as
            ' CanOpenProjectCommandDelegate returns True.
            If CanOpenProjectCommandDelegate() = True Then
                Dim _file As New System.IO.FileInfo(fileToOpen)
                If _file.Exists = True Then
                    Dim _project As SRProject = _ModelFactory.CreateProject(SR_STANDARD.BS_EN_STD)
                    Dim _extension As String = UCase(_file.Extension)
                    Select Case _extension
                        Case ".SRPX"
                            _ProjectXmlSerializer.Deserialize(_project, fileToOpen)
                            ' A sample keeps only its file name as Path, not the full sample path.
                            ' It is published as a new project and is not added to the recent
                            ' files.
                            _project.Path = _file.Name
                        Case Else
                            _MessageBoxService.Show(Replace(_ErrorOpeningMessage, "<fileToOpen>", fileToOpen), _ErrorOpeningCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
                            Exit Sub
                    End Select
                    StrikeRisk.Modules.Core.Helpers.ProjectCleaner.CleanProject(_SRDataRepository, _project, _project.Standard)
                    ' Navigation is requested before the event is published, so subscribers run
                    ' after the project view has been asked for.
                    NavigateToProject(_project)
                    PublishProjectNewEvent(_project)
                Else
                    _MessageBoxService.Show(Replace(_FileNotFoundMessage, "<fileToOpen>", fileToOpen), _FileNotFoundCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            _MessageBoxService.Show(Replace(_ErrorOpeningMessage, "<fileToOpen>", fileToOpen), _ErrorOpeningCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Attempt to open the given project. If successfull the projects full path is added into
    ''' the Most Recently Used collection maintained by the IMRUService instance.
    ''' </summary>
    ''' <param name="fileToOpen"></param>
    ''' <remarks></remarks>
    Public Sub TryOpenProject(ByVal fileToOpen As String) Implements ICoreViewModel.TryOpenProject
        Try
            If CanOpenProjectCommandDelegate() = True Then
                Dim _file As New System.IO.FileInfo(fileToOpen)
                If _file.Exists = True Then
                    Dim _project As SRProject = _ModelFactory.CreateProject(SR_STANDARD.BS_EN_STD)
                    ' The extension is upper-cased so that the match is case-insensitive.
                    Dim _extension As String = UCase(_file.Extension)
                    Select Case _extension
                        Case ".SRP"
                            Dim _version5Project As New SR1Project()
                            _SR1ProjectXmlSerializer.Deserialize(_version5Project, fileToOpen)
                            ImportVersion5(_version5Project, _project, _file.DirectoryName)
                            ' An imported legacy project gets only the bare file name as its Path,
                            ' not the .srp path, while .srpx projects keep the full path.
                            _project.Path = System.IO.Path.GetFileNameWithoutExtension(fileToOpen)
                        Case ".SRPX"
                            _ProjectXmlSerializer.Deserialize(_project, fileToOpen)
                            _project.Path = fileToOpen
                        ' Files with this extension are ignored silently. No message is shown and
                        ' no recent-file entry is added.
                        Case ".APPLICATION"
                            Exit Sub
                        Case Else
                            _MessageBoxService.Show(Replace(_ErrorOpeningMessage, "<fileToOpen>", fileToOpen), _ErrorOpeningCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
                            Exit Sub
                    End Select
                    ' Cleaning uses the project's own Standard after loading, which is 0 for
                    ' legacy imports.
                    StrikeRisk.Modules.Core.Helpers.ProjectCleaner.CleanProject(_SRDataRepository, _project, _project.Standard)
                    NavigateToProject(_project)
                    ' The file is added to the recent list once it has opened.
                    _MRUService.AddMRUItem(fileToOpen)
                    PublishProjectOpenEvent(_project)
                Else
                    _MessageBoxService.Show(Replace(_FileNotFoundMessage, "<fileToOpen>", fileToOpen), _FileNotFoundCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            _MessageBoxService.Show(Replace(_ErrorOpeningMessage, "<fileToOpen>", fileToOpen), _ErrorOpeningCaption, GenericMessageBoxButton.Ok, GenericMessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub TryOpenProject() Implements ICoreViewModel.TryOpenProject
        If CanOpenProjectCommandDelegate() Then
            Dim _fileNameToOpen As String = Me._OpenFileDialogService.Show(Me._OpenFileDialogTitle, Me._OpenFileDialogFilter)
            ' File.Exists returns False for Nothing or an empty string, so a cancelled dialog
            ' simply does nothing.
            If System.IO.File.Exists(_fileNameToOpen) Then
                TryOpenProject(_fileNameToOpen)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attempts to create a new SRProject instance using the given SR_STANDARD, navigates to
    ''' the new project and publishes a ProjectNewEvent for it.
    ''' </summary>
    ''' <param name="template"></param>
    Public Sub TryNewProject(Optional ByVal template As String = "") Implements ICoreViewModel.TryNewProject
        Try
            If CanNewProjectCommandDelegate() Then
                ' template is numeric text for an SR_STANDARD value; the default empty template
                ' takes CreateNewProject's default standard.
                Dim _Project As SRProject = If(template = "", CreateNewProject(GetProjectName()), CreateNewProject(GetProjectName(), CInt(template)))

                NavigateToProject(_Project)
                PublishProjectNewEvent(_Project)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' If the _CanShutDown boolean has been set to false then the args.Cancel value is set to true,
    ''' therefore cancelling the shutdown.
    ''' </summary>
    Public Function CanShutdownCommandDelegate() As Boolean
        Return True
    End Function

    Public Sub ShutdownCommandDelegate(ByVal args As CancelEventArgs)
        Try
            ' Navigating to HomeView lets the current view accept or refuse leaving. The outcome
            ' reaches ContinueShutdownCommandDelegate through the callback.
            _RegionManager.RequestNavigate("ApplicationRegion", "HomeView", AddressOf ContinueShutdownCommandDelegate)

        Catch ex As Exception
            ' Makes up to 10 further navigation attempts, pumping the dispatcher before each one.
            ' If all of them throw, nothing else is tried, and the close then depends only on the
            ' current value of _CanShutDown.
            For iteration As Integer = 1 To 10
                If NavigationProblemWorkaround() Then
                    Exit For
                End If
            Next
        End Try

        ' _CanShutDown is only set by ContinueShutdownCommandDelegate, and it starts False. If no
        ' successful navigation result has set it to True by this point, the close is cancelled.
        If _CanShutDown = False Then
            args.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Workaround for problem that RequestNavigate sometimes throws error 
    ''' (https://compositewpf.codeplex.com/workitem/8616).
    ''' Posted in June 2011, still not fixed at March 2013.
    ''' Most likely caused by DispathcerPriority.Normal on the Loaded event:
    ''' ViewModelAttacher.SetLoadedDataContext(Page, GetType(UserManagement.UserManagementViewModel))
    ''' when usercontrol is loaded -> it raises a loaded event -> weirdness.
    ''' </summary>
    ''' <returns>True if navigation started without exception</returns>
    ''' <remarks></remarks>
    Private Function NavigationProblemWorkaround() As Boolean
        Try
            DoEvents()
            _RegionManager.RequestNavigate("ApplicationRegion", "HomeView", AddressOf ContinueShutdownCommandDelegate)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Simulate the DoEvents function from VB6 / WF. Do not use this code in production. Its a hack. Seriously.
    ''' See http://msdn.microsoft.com/en-us/library/bb264351.aspx
    ''' </summary>
    ''' <remarks>Not for use in production, this is purely so we can emulate a messy hack</remarks>
    Public Sub DoEvents()
        ' PushFrame runs a nested message loop until ExitFrame runs. ExitFrame is queued at
        ' Background priority, which is below input and render, so queued higher-priority work is
        ' processed before the loop exits.
        Dim frame = New Windows.Threading.DispatcherFrame() ' define a new dispatcher frame
        Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Background, _
           New Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrame), frame) ' virtually start a new thread that exits the frame when finished
        Windows.Threading.Dispatcher.PushFrame(frame) ' block the current thread until the frame sais stop
    End Sub

    Public Function ExitFrame(ByVal f As Object) As Object
        ' Stops blocking. This code seems to be called after al the other ui-events have been handeled, because the UI Thread is idle
        CType(f, Windows.Threading.DispatcherFrame).Continue = False
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks the navigation result, if the request to navigate to HomeView is cancelled then the _CanShutDown
    ''' variable is set to false, resulting in a cancellation of the application shutdown request. When the 
    ''' Region Manager has navigated to another page the code in this method is executed. This will cause the
    ''' _CanShutDown property to be set to true, resulting in the application closing.
    ''' </summary>
    ''' <param name="navigationResult"></param>
    Private Sub ContinueShutdownCommandDelegate(ByVal navigationResult As NavigationResult)
        Try
            ' Result is a nullable Boolean. When navigation ends without a result, Value throws,
            ' and the exception is rethrown to the navigation service instead of setting the flag.
            _CanShutDown = navigationResult.Result.Value
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub OpenProjectCommandDelegate()
        TryOpenProject()
    End Sub

    Public Function CanOpenProjectCommandDelegate() As Boolean
        Return True
    End Function

    Public Sub NewProjectCommandDelegate(Optional ByVal Template As String = "")
        If CanNewProjectCommandDelegate() Then
            Me.TryNewProject(Template)
        End If
    End Sub

    Public Function CanNewProjectCommandDelegate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' asks the Undo Service to undo the last change
    ''' </summary>
    Public Sub UndoCommandDelegate()
        ' Undo failures are swallowed, and the stack-change handlers then refresh the command
        ' state.
        Try
            _UndoService.Undo()
        Catch ex As Exception
            ' DO NOTHING
        End Try
    End Sub

    ''' <summary>
    ''' asks the Undo Service if CanUndo
    ''' </summary>
    Public Function CanUndoCommandDelegate() As Boolean
        Return Me._UndoService.CanUndo
    End Function

    ''' <summary>
    ''' asks the Undo Service to Redo the last Undo request
    ''' </summary>
    Public Sub RedoCommandDelegate()
        ' Redo failures are swallowed in the same way as Undo.
        Try
            _UndoService.Redo()
        Catch ex As Exception
            ' DO NOTHING
        End Try
    End Sub

    ''' <summary>
    ''' asks the Undo Service if CanRedo
    ''' </summary>
    Public Function CanRedoCommandDelegate() As Boolean
        Return Me._UndoService.CanRedo
    End Function

    Private Sub AboutCommandDelegate()
        Try
            ' Each call builds a new view and view model, and the dialog is modal.
            Dim _aboutView As New StrikeRisk.Views.AboutView(New AboutViewModel(_ResourceManagerService, _SettingsService, _LicenseService))
            _aboutView.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    Public Function CanAboutCommandDelegate() As Boolean
        Return True
    End Function

    Private Sub OptionsCommandDelegate()
        Try
            ' A new options view is built on every call and shown modally. Errors are swallowed.
            Dim _optionsView As New StrikeRisk.Views.OptionsView(New OptionsViewModel(_SettingsService, _OpenFileDialogService, _ResourceManagerService), _SettingsService)
            _optionsView.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    Public Function CanOptionsCommandDelegate() As Boolean
        Return True
    End Function

#Region " HELPER METHODS "
    ''' <summary>
    ''' Calls each of the RegisterXXXXCommand Methods in the CoreViewModel. Registering the command within the GlobalCommands
    ''' allow these codes to be shared across the entire application. GlobalCommandProxy is used in the XAML, this is where
    ''' user interface interacts with an actual command
    ''' </summary>
    Private Sub RegisterCommands()
        RegisterOpenCommand()
        RegisterNewCommand()
        RegisterShutdownCommand()
        RegisterUndoCommand()
        RegisterRedoCommand()
        RegisterAboutCommand()
        RegisterOptionsCommand()
    End Sub

    Private Sub RegisterOpenCommand()
        Try
            Me._GlobalCommands.OpenCommand.RegisterCommand(Me._OpenCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterNewCommand()
        Try
            Me._GlobalCommands.NewCommand.RegisterCommand(Me._NewCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterShutdownCommand()
        Try
            Me._GlobalCommands.ShutdownCommand.RegisterCommand(Me._ShutdownCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterUndoCommand()
        Try
            Me._GlobalCommands.UndoCommand.RegisterCommand(Me._UndoCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterRedoCommand()
        Try
            Me._GlobalCommands.RedoCommand.RegisterCommand(Me._RedoCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterAboutCommand()
        Try
            Me._GlobalCommands.AboutCommand.RegisterCommand(Me._AboutCommand)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RegisterOptionsCommand()
        Try
            Me._GlobalCommands.OptionsCommand.RegisterCommand(Me._OptionsCommand)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' toggles the IsActive property of the RelayCommands to true or false depending upon the view that
    ''' is currently active
    ''' </summary>
    ''' <param name="IsActive"></param>
    Private Sub UpdateCommandsIsActive(ByVal IsActive As Boolean)
        Try
            Me._OpenCommand.IsActive = IsActive
            Me._NewCommand.IsActive = IsActive
            Me._ShutdownCommand.IsActive = IsActive
            Me._UndoCommand.IsActive = IsActive
            Me._RedoCommand.IsActive = IsActive
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' returns a resource string containing the word Project and a number, in the
    ''' form 'Project <<_ProjectCount>>', The _ProjectCount is incremented by one
    ''' before returning the string.
    ''' </summary>
    Private Function GetProjectName() As String
        Try
            _ProjectCount += 1
            Return Me._ResourceManagerService.GetResourceString("CoreStrings", "CoreViewModel_Project") & CStr(_ProjectCount)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds event handlers for UndoStackChanged and RedoStackChanged. This handlers
    ''' will re-evalutae the IsActive / CanExecute of the Undo and Redo commands each time
    ''' they are fired.
    ''' </summary>
    Private Sub AddEventHandlers()
        Try
            AddHandler Me._UndoService.UndoStackChanged, New IUndoService.UndoStackChangedEventHandler(AddressOf OnUndoStackChanged)
            AddHandler Me._UndoService.RedoStackChanged, AddressOf OnRedoStackChanged
        Catch ex As Exception

        End Try
    End Sub

    Private Function CreateNewProject(ByVal Name As String, Optional ByVal Standard As SR_STANDARD = StrikeRisk.Resources.Enums.SR_STANDARD.BS_EN_STD) As SRProject
        Try
            Dim _Project As SRProject = _ModelFactory.CreateProject(Standard)
            _Project.Path = Name
            Return _Project
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub ImportVersion5(ByVal SR1Project As SR1Project, ByVal Project As SRProject, ByVal basePath As String)
        ' The current directory is switched to the legacy project's folder because case reference
        ' paths are opened with FileInfo, which resolves relative paths against the current
        ' directory. The directory is restored in Finally; an error reaches the caller, which
        ' opens nothing.
        Dim _oldDirectory As String = System.IO.Directory.GetCurrentDirectory()
        Try
            IO.Directory.SetCurrentDirectory(basePath)
            ' The cases, and below that each new case's structures, lines and zones, are cleared
            ' so that the result contains only imported items and none of the factory defaults.
            Project.Cases.Clear()
            With SR1Project
                Project.Standard = SR_STANDARD.BS_EN_STD
                Project.Name = .Name
                ' The legacy text holds the two characters backslash and n rather than a real line
                ' break. VB does not treat "\n" as an escape, so this replaces that literal pair.
                Project.Address = Replace(.Address, "\n", vbNewLine)
                Project.Ref = .Reference
                Project.CalculationNotes = Replace(.Notes, "\n", vbNewLine)
                Project.Client = .Title
                Project.Author = .Author
            End With
            Dim _version5Case As SR1Case

            For Each version5CaseReference As SR1CaseReference In SR1Project.CaseReferences
                _version5Case = New SR1Case()
                Dim _file As New System.IO.FileInfo(version5CaseReference.Path)
                ' A case file that does not exist is skipped without any message, so the imported
                ' project can have fewer cases than the legacy reference list.
                If (_file.Exists = True) Then
                    _SR1CaseXmlSerializer.Deserialize(_version5Case, _file.FullName)
                    ' Case 0 from the factory is the template for every imported case.
                    Dim _standard6Case As SRCase = _ModelFactory.CreateCase(SR_STANDARD.BS_EN_STD)

                    With _standard6Case
                        .Structures.Clear()
                        .Lines.Clear()
                        .Zones.Clear()
                    End With

                    ' CASE LOAD DATA DETECTED HERE
                    With _version5Case
                        _standard6Case.ConsiderR1 = .ConsiderR1
                        _standard6Case.ConsiderR2 = .ConsiderR2
                        _standard6Case.ConsiderR3 = .ConsiderR3
                        _standard6Case.ConsiderR4 = .ConsiderR4
                        Dim _defaultsUsed As Boolean = .DefaultsUsed
                        _standard6Case.Ks1 = .Ks1
                        _standard6Case.CaseName = .Name
                        _standard6Case.CaseNote = Replace(.Notes, "\n", vbNewLine)
                        ' Shield comes in as a legacy number and is stored as an integer index.
                        _standard6Case.StructureShieldValue = .Shield
                        If _standard6Case.StructureShieldValue = 8 Then _standard6Case.Ks1 = .Ks1
                        _standard6Case.LightningProtectionSystem = .Protection.TableB2
                        Dim _singleZoneCultural As Boolean = .SingleZoneCultural
                        Dim _singleZoneService As Boolean = .SingleZoneService
                        _standard6Case.Title = .Title
                        Dim _totalPersons As Double = .TotalPersons
                    End With

                    ' ENVIRONMENT LOAD DATA DETECTED HERE
                    Dim _standard6Environment As SRCase = _standard6Case
                    Dim _tableA1b As Integer
                    With _version5Case.Environment
                        Const _flashDensityInputMode_cloudToEarth_roundedToNearestHundredth As Integer = 1
                        ' Legacy densities are always imported in this one input mode, whatever
                        ' mode the legacy file used.
                        _standard6Environment.FlashDensityInputMode = _flashDensityInputMode_cloudToEarth_roundedToNearestHundredth

                        Dim _flashDensity As Double
                        If .FlashDensity < 10 Then
                            _flashDensity = .FlashDensity / 100
                        Else
                            _flashDensity = (.FlashDensity - 9) / 10
                        End If

                        ' The legacy flash density index is converted in two bands and then scaled
                        ' by ten. Below 10 it steps by 0.01: 5 gives 0.05 and is stored as 0.5.
                        ' From 10 up it steps by 0.1 from 0.1: 10 gives 0.1 and is stored as 1,
                        ' and 12 gives 0.3 and is stored as 3. Both bands must change together, or
                        ' imported densities will jump at the boundary.
                        _standard6Environment.FlashDensity = _flashDensity * 10

                        _standard6Environment.Rho = .Rho
                        _tableA1b = .TableA1b
                        _standard6Environment.ServiceLineDensity = .TableA4
                    End With

                    ' STRUCTURES DATA DETECTED HERE
                    For Each Version5Structure As SR1Structure In _version5Case.Structures
                        Dim _standard6Structure As SRStructure = _ModelFactory.CreateStructure(SR_STANDARD.BS_EN_STD)
                        With Version5Structure
                            _standard6Structure.Dimension1 = .Dimension1
                            _standard6Structure.Dimension2 = .Dimension2
                            _standard6Structure.Dimension3 = .Dimension3
                            _standard6Structure.Dimension4 = .Dimension4
                            _standard6Structure.Identification = .Identification
                            _standard6Structure.Shape = .Shape
                            _standard6Structure.LocationRelativeToSurroundings = .TableA1a
                        End With
                        _standard6Case.Structures.Add(_standard6Structure)
                        ' The primary structure's per-structure TableA1a value is replaced with
                        ' the case-wide TableA1b value. The test runs after Add, so it sees the
                        ' structure as it stands in the case.
                        If _standard6Structure.IsPrimary = True Then
                            _standard6Structure.LocationRelativeToSurroundings = _tableA1b
                        End If
                    Next

                    ' LINES DATA DETECTED HERE
                    For Each Version5Line As SR1Line In _version5Case.Lines
                        Dim _standard6Line As SRLine = _ModelFactory.CreateLine(SR_STANDARD.BS_EN_STD)
                        ' CreateLine must return a line with at least one section, because
                        ' every legacy line value that belongs to a section is written into
                        ' section 0 only.
                        Dim _lineSection As SRLineSection = _standard6Line.LineSections(0)
                        With Version5Line
                            _lineSection.HeightOfLine = .Hc
                            _standard6Line.Identification = .Identification
                            _lineSection.LengthOfLine = .Lc
                            ' The remote structure number is shifted down by one, so legacy 1
                            ' becomes index 0 and legacy 0 becomes -1.
                            _standard6Line.ConnectedRemoteStructureIndex = .RemoteStructure - 1
                            _standard6Line.LocationRelativeToSurroundings = .TableA1c
                            _lineSection.TypeOfServiceToTheStructure = .TableA2
                            _lineSection.PresenceOfTransformer = .TableA3
                            _standard6Line.ServiceEntranceSpd = .TableB3
                            _standard6Line.CoordinatedSpdSet = .TableB3b
                            _standard6Line.InternalWiringType = .TableB5
                            _standard6Line.ConnectedEquipmentWithstand = .TableB6
                            _standard6Line.IncomingLineShielding = .TableB7

                            ' PSPD values are looked up from the repository by the legacy TableB3
                            ' indexes with standard 0, as well as being stored as the raw indexes
                            ' above.
                            _standard6Line.PSPDe = _SRDataRepository.GetValueFromIndex(SR_STANDARD.BS_EN_STD, "TableB3", .TableB3)
                            _standard6Line.PSPDc = _SRDataRepository.GetValueFromIndex(SR_STANDARD.BS_EN_STD, "TableB3", .TableB3b)

                        End With

                        _standard6Case.Lines.Add(_standard6Line)
                    Next

                    For Each Version5Zone As SR1Zone In _version5Case.Zones
                        Dim _standard6Zone As SRZone = _ModelFactory.CreateZone(SR_STANDARD.BS_EN_STD)
                        With Version5Zone
                            _standard6Zone.Identification = .Identification
                            _standard6Zone.Lf1 = .Lf1
                            _standard6Zone.Lf2 = .Lf2
                            _standard6Zone.Lf3 = .Lf3
                            _standard6Zone.Lo1 = .Lo1
                            _standard6Zone.Lo2 = .Lo2
                            _standard6Zone.ZoneLocation = .Location
                            _standard6Zone.Lt1 = .Lt1
                            ' Each protection flag is set only when the legacy probability equals
                            ' that exact value. Otherwise the flag keeps whatever CreateZone gave
                            ' it.
                            If .PAb = 0.01 Then _standard6Zone.Protection.InsulationOfExposedConductor = True
                            If .PAc = 0.01 Then _standard6Zone.Protection.EffectiveSoilEquipotentialization = True
                            If .PAd = 0.1 Then _standard6Zone.Protection.WarningNotices = True
                            If .PAe = 0.0 Then _standard6Zone.Protection.PhysicalRestrictions = True

                            _standard6Zone.ShieldAtZoneBoundary = .Shield
                            ' Ks2 is copied only for shield value 6. For any other shield the zone
                            ' keeps the factory value.
                            If _standard6Zone.ShieldAtZoneBoundary = 6 Then _standard6Zone.Ks2 = .Ks2
                            _standard6Zone.TypeOfSoilOrFloor = .TableC2
                            _standard6Zone.FireProtectionSystem = .TableC3
                            _standard6Zone.RiskOfFireOrPhysicalDamage = .TableC4
                            _standard6Zone.L1DueToSpecialHazard = .TableC5a
                            _standard6Zone.L1DueToStepAndTouchVoltage = .TableC1a
                            ' Legacy TableC1b indexes below 38 are copied unchanged, 38 becomes
                            ' 39, and anything above 38 becomes 38.
                            Select Case .TableC1b
                                Case Is < 38
                                    _standard6Zone.L1DueToFireOrPhysicalDamage = .TableC1b
                                Case 38
                                    _standard6Zone.L1DueToFireOrPhysicalDamage = 39
                                Case Else
                                    _standard6Zone.L1DueToFireOrPhysicalDamage = 38
                            End Select
                            _standard6Zone.L1DueToOvervoltage = .TableC1c
                            _standard6Zone.L2DueToFireOrPhysicalDamage = .TableC6a
                            _standard6Zone.L2DueToOvervoltage = .TableC6b
                            _standard6Zone.L3DueToFireOrPhysicalDamage = .TableC6c
                            _standard6Zone.L4DueToSpecialHazard = .TableC5b
                            _standard6Zone.L4DueToStepAndTouchVoltage = .TableC7c
                            _standard6Zone.L4DueToFireOrPhysicalDamage = .TableC7a
                            _standard6Zone.L4DueToOvervoltage = .TableC7b

                            _standard6Zone.LOSS0 = .LOSS0
                            _standard6Zone.LOSS1 = .LOSS1
                            _standard6Zone.LOSS2 = .LOSS2
                            _standard6Zone.LOSS3 = .LOSS3
                            _standard6Zone.LOSS4 = .LOSS4
                            _standard6Zone.LOSS5 = .LOSS5
                            _standard6Zone.LOSS6 = .LOSS6
                        End With

                        _standard6Case.Zones.Add(_standard6Zone)
                    Next

                    Project.Cases.Add(_standard6Case)
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            IO.Directory.SetCurrentDirectory(_oldDirectory)
        End Try

    End Sub

    Private Sub NavigateToProject(ByVal p As SRProject)
        Try
            ' The project travels to ProjectView under the "PROJECT" key, so the target view must
            ' read that exact key.
            Dim _parameters As New NavigationParameters()
            _parameters.Add("PROJECT", p)

            Dim _uri As New Uri("ProjectView", UriKind.Relative)             'Ensure uri is here
            _RegionManager.RequestNavigate("ApplicationRegion", _uri, AddressOf ContinueNavigateToProject, _parameters) 'Ensure uri is here
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub PublishCaseSelectedEvent(SRCase As SRCase)
        Try
            _EventAggregator.GetEvent(Of CaseSelectedEvent).Publish(New CaseSelectedEventMessage(SRCase))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ContinueNavigateToProject()
    End Sub

    Private Sub InitaliseResourceStrings()
        Try
            Me._OpenFileDialogTitle = Me._ResourceManagerService.GetResourceString("CoreStrings", "OpenFileDialogTitle")
            Me._OpenFileDialogFilter = Me._ResourceManagerService.GetResourceString("CoreStrings", "OpenFileDialogFilter")
            Me._FileNotFoundCaption = Me._ResourceManagerService.GetResourceString("CoreStrings", "CoreViewModel_FileNotFoundCaption")
            Me._FileNotFoundMessage = Me._ResourceManagerService.GetResourceString("CoreStrings", "CoreViewModel_FileNotFoundMessage")
            Me._ErrorOpeningMessage = Me._ResourceManagerService.GetResourceString("CoreStrings", "CoreViewModel_ErrorOpeningMessage")
            Me._ErrorOpeningCaption = Me._ResourceManagerService.GetResourceString("CoreStrings", "CoreViewModel_ErrorOpeningCaption")
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The UndoService publishes an event when the Undo Stack Changes, this may happen 
    ''' as a result of Undoing a command, or Redoing a command (for example). When this
    ''' event is published the Undo Command's CanExecute needs to be re-evaluated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnUndoStackChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me._UndoCommand.RaiseCanExecuteChanged()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The UndoService publishes an event when the Redo Stack Changes, this may happen 
    ''' as a result of Undoing a command, or Redoing a command (for example). When this
    ''' event is published the Redo Command's CanExecute needs to be re-evaluated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnRedoStackChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me._RedoCommand.RaiseCanExecuteChanged()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PublishProjectOpenEvent(ByVal Project As SRProject)
        Try
            Dim _message As New ProjectOpenEventMessage(Project)
            Me._EventAggregator.GetEvent(Of ProjectOpenEvent).Publish(_message)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PublishProjectNewEvent(ByVal Project As SRProject)
        Try
            Dim _message As New ProjectNewEventMessage(Project)
            Me._EventAggregator.GetEvent(Of ProjectNewEvent).Publish(_message)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
