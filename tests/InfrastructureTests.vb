Imports System.IO
Imports System.Threading
Imports Unity
Imports Prism.Events
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' Undo, redo, the refresh of the summary and validation, through the view models of a new
    ''' project composed by the bootstrapper.
    ''' </summary>
    Public Class InfrastructureTests
        Implements IDisposable

        Private Class MessageBoxAnswer
            Implements IMessageBoxService
            Public Answer As GenericMessageBoxResult = GenericMessageBoxResult.No
            Public Asked As Integer
            Public Function Show(Message As String, Caption As String, Button As GenericMessageBoxButton, Optional Icon As GenericMessageBoxIcon = GenericMessageBoxIcon.None) As GenericMessageBoxResult Implements IMessageBoxService.Show
                Asked += 1
                Return Answer
            End Function
        End Class

        Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "StrikeRiskInfrastructureTests", Guid.NewGuid().ToString("N"))
        Private ReadOnly _SettingsFilePath As String = SettingsService.FilePath
        Private ReadOnly _MRUFilePath As String = MRUService.FilePath
        Private ReadOnly _MessageBox As New MessageBoxAnswer
        Private ReadOnly _Boot As Bootstrapper
        Private ReadOnly _Project As ProjectViewModel

        Public Sub New()
            Directory.CreateDirectory(_Folder)
            SettingsService.FilePath = Path.Combine(_Folder, "Settings.xml")
            MRUService.FilePath = Path.Combine(_Folder, "RecentFiles.xml")
            _Boot = New Bootstrapper(MessageBoxService:=_MessageBox)
            _Boot.Run()
            _Boot.Container.Resolve(Of ITemplatesViewModel)().NewProjectCommand.Execute(CStr(SR_STANDARD.EN_62305_2))
            _Project = CType(_Boot.RegionManager.Regions("ApplicationRegion").ActiveView, ProjectViewModel)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SettingsService.FilePath = _SettingsFilePath
            MRUService.FilePath = _MRUFilePath
            Directory.Delete(_Folder, True)
        End Sub

        Private ReadOnly Property SelectedCase As ICaseViewModel
            Get
                Return _Project.CaseViewModels(_Project.SelectedIndex)
            End Get
        End Property

        Private ReadOnly Property UndoStackCount As Integer
            Get
                Return _Boot.Container.Resolve(Of IUndoService)().UndoStack.Count
            End Get
        End Property

        ''' <summary>
        ''' The edit adds one step; the global Undo command puts back every value read, Redo brings
        ''' the edit back.
        ''' </summary>
        Private Sub AssertOneUndoStep(edit As Action, read As Func(Of Object()))
            Dim before = read()
            Dim count = UndoStackCount
            edit()
            Dim after = read()
            Assert.NotEqual(before, after)
            Assert.Equal(count + 1, UndoStackCount)
            _Boot.GlobalCommands.UndoCommand.Execute(Nothing)
            Assert.Equal(before, read())
            Assert.Equal(count, UndoStackCount)
            _Boot.GlobalCommands.RedoCommand.Execute(Nothing)
            Assert.Equal(after, read())
        End Sub

        <Fact>
        Public Sub ZoneIdentificationUndoesAndRedoesAsOneStep()
            Dim zone = SelectedCase.ZonesViewModel.ZoneViewModels(0)
            AssertOneUndoStep(Sub() zone.Identification = "Plant room",
                              Function() {zone.Identification, SelectedCase.SRCase.Zones(0).Identification})
        End Sub

        <Fact>
        Public Sub InsertedStructureUndoesAndRedoesAsOneStep()
            Dim structures = SelectedCase.StructuresViewModel
            AssertOneUndoStep(Sub() structures.InsertStructureCommand.Execute(Nothing),
                              Function() New Object() {structures.StructureViewModels.Count, SelectedCase.SRCase.Structures.Count})
        End Sub

        <Fact>
        Public Sub LightningProtectionRowAndItsPBUndoAndRedoAsOneStep()
            Dim protection = SelectedCase.ProtectionViewModel
            Dim row = protection.LightningProtectionSystemTable.SRTableRows.First(Function(r) r.Index <> 0 AndAlso r.Value <> protection.PB)
            AssertOneUndoStep(Sub() protection.LightningProtectionSystemSelectedItem = row,
                              Function() {protection.LightningProtectionSystemSelectedItem, protection.PB, SelectedCase.SRCase.PB, SelectedCase.SRCase.LightningProtectionSystem})
        End Sub

        <Fact>
        Public Sub UndoAndRedoCommandsFollowTheStacks()
            Dim undo = _Boot.GlobalCommands.UndoCommand
            Dim redo = _Boot.GlobalCommands.RedoCommand
            Dim undoChanges = 0
            AddHandler undo.CanExecuteChanged, Sub() undoChanges += 1
            Assert.False(undo.CanExecute(Nothing))
            SelectedCase.GeneralViewModel.Title = "Warehouse"
            Assert.True(undoChanges > 0)
            Assert.True(undo.CanExecute(Nothing))
            Assert.False(redo.CanExecute(Nothing))
            undo.Execute(Nothing)
            Assert.False(undo.CanExecute(Nothing))
            Assert.True(redo.CanExecute(Nothing))
        End Sub

        <Fact>
        Public Sub CloseAsksToSaveOnlyWhileTheUndoStackDiffersFromTheSavedOne()
            _MessageBox.Answer = GenericMessageBoxResult.Cancel
            SelectedCase.GeneralViewModel.Title = "Warehouse"
            _Boot.GlobalCommands.CloseCommand.Execute(Nothing)
            Assert.Equal(1, _MessageBox.Asked)
            Assert.Same(_Project, _Boot.RegionManager.Regions("ApplicationRegion").ActiveView)
            _Boot.GlobalCommands.UndoCommand.Execute(Nothing)
            _Boot.GlobalCommands.CloseCommand.Execute(Nothing)
            Assert.Equal(1, _MessageBox.Asked)
            Assert.IsAssignableFrom(Of IHomeViewModel)(_Boot.RegionManager.Regions("ApplicationRegion").ActiveView)
        End Sub

        <Fact>
        Public Sub SummaryShowsTheNewR1AfterAnEdit()
            Dim srCase = SelectedCase.SRCase
            Dim summary = CType(_Boot.RegionManager.FillRegion("SummaryRegion", srCase).ActiveView, ISummaryViewModel)
            Dim oldR1 = srCase.R1
            WaitFor(Function() summary.R1Total = oldR1)
            Dim publishedR1 As New List(Of Double)
            _Boot.EventAggregator.GetEvent(Of PropertyChangedEvent)().Subscribe(Sub(m) publishedR1.Add(srCase.R1), ThreadOption.PublisherThread, True)
            Dim section = SelectedCase.LinesViewModel.LineViewModels(0).LineSectionViewModels(0)
            section.LengthOfLine = section.LengthOfLine / 2
            Assert.NotEqual(oldR1, srCase.R1)
            ' Published once the model holds the edit, so subscribers read the new figures.
            Assert.Equal(srCase.R1, publishedR1.Last())
            Assert.True(WaitFor(Function() summary.R1Total = srCase.R1))
        End Sub

        <Fact>
        Public Sub TooLongCaseNameIsAValidationErrorUntilShortened()
            Dim general = SelectedCase.GeneralViewModel
            Dim viewModel = CType(general, ViewModelBase)
            general.CaseName = New String("x"c, 151)
            Assert.True(viewModel.HasErrors)
            Assert.Single(viewModel.GetErrors("CaseName").Cast(Of Object)())
            general.CaseName = "Office"
            Assert.False(viewModel.HasErrors)
        End Sub

        Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
            For i = 1 To 100
                If condition() Then Return True
                Thread.Sleep(50)
            Next
            Return condition()
        End Function

    End Class

End Namespace
