Imports Unity
Imports Prism.Events
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' Undo, redo, the refresh of the summary and validation, through the view models of a new
    ''' project composed by the bootstrapper.
    ''' </summary>
    Public Class InfrastructureTests
        Inherits TestProgram

        ''' <summary>
        ''' xUnit builds a new instance of the class for each test, so every test starts from its
        ''' own new project made by NewProject.
        ''' </summary>
        Private ReadOnly _Project As ProjectViewModel = NewProject()

        Private ReadOnly Property SelectedCase As ICaseViewModel
            Get
                ' Read anew on each access, so after a change of SelectedIndex the tests edit and
                ' read the newly selected case.
                Return _Project.CaseViewModels(_Project.SelectedIndex)
            End Get
        End Property

        Private ReadOnly Property UndoStackCount As Integer
            Get
                ' The counts taken around an edit only compare if this resolves the same undo
                ' service every time.
                Return Boot.Container.Resolve(Of IUndoService)().UndoStack.Count
            End Get
        End Property

        ''' <summary>
        ''' The edit adds one step; the global Undo command puts back every value read, Redo brings
        ''' the edit back.
        ''' </summary>
        Private Sub AssertOneUndoStep(edit As Action, read As Func(Of Object()))
            ' read returns every value the edit should touch, as an array; Assert.Equal compares
            ' arrays item by item, so one check covers the view model and the model together.
            Dim before = read()
            Dim count = UndoStackCount
            edit()
            Dim after = read()
            Assert.NotEqual(before, after)
            ' Exactly one new entry: an edit that pushed separate steps for the view model and the
            ' model would fail here.
            Assert.Equal(count + 1, UndoStackCount)
            ' Undo goes through the global command, so its wiring to the undo service is tested as
            ' well as the undo itself.
            Boot.GlobalCommands.UndoCommand.Execute(Nothing)
            Assert.Equal(before, read())
            Assert.Equal(count, UndoStackCount)
            ' Redo must restore the edited values; the stack count after the redo is not checked.
            Boot.GlobalCommands.RedoCommand.Execute(Nothing)
            Assert.Equal(after, read())
        End Sub

        <Fact>
        Public Sub ZoneIdentificationUndoesAndRedoesAsOneStep()
            ' The identification is read from both the zone view model and the model zone, so the
            ' edit, its undo and its redo must reach both.
            Dim zone = SelectedCase.ZonesViewModel.ZoneViewModels(0)
            AssertOneUndoStep(Sub() zone.Identification = "Plant room",
                              Function() {zone.Identification, SelectedCase.SRCase.Zones(0).Identification})
        End Sub

        <Fact>
        Public Sub InsertedStructureUndoesAndRedoesAsOneStep()
            Dim structures = SelectedCase.StructuresViewModel
            ' The count of structure view models and the count of model structures must move
            ' together under one step.
            AssertOneUndoStep(Sub() Boot.GlobalCommands.InsertStructureCommand.Execute(Nothing),
                              Function() New Object() {structures.StructureViewModels.Count, SelectedCase.SRCase.Structures.Count})
        End Sub

        <Fact>
        Public Sub LightningProtectionRowAndItsPBUndoAndRedoAsOneStep()
            Dim protection = SelectedCase.ProtectionViewModel
            ' Picks a row that is not index 0 and whose value differs from the current PB, so
            ' selecting it is sure to change PB; First throws if no such row exists. The selection
            ' and its PB change must then undo as a single step.
            Dim row = protection.LightningProtectionSystemTable.SRTableRows.First(Function(r) r.Index <> 0 AndAlso r.Value <> protection.PB)
            AssertOneUndoStep(Sub() protection.LightningProtectionSystemSelectedItem = row,
                              Function() {protection.LightningProtectionSystemSelectedItem, protection.PB, SelectedCase.SRCase.PB, SelectedCase.SRCase.LightningProtectionSystem})
        End Sub

        <Fact>
        Public Sub UndoAndRedoCommandsFollowTheStacks()
            Dim undo = Boot.GlobalCommands.UndoCommand
            Dim redo = Boot.GlobalCommands.RedoCommand
            Dim undoChanges = 0
            ' Counts CanExecuteChanged raisings, so a bound button would learn that Undo became
            ' available, not just CanExecute turning True.
            AddHandler undo.CanExecuteChanged, Sub() undoChanges += 1
            ' A new project starts with nothing to undo.
            Assert.False(undo.CanExecute(Nothing))
            SelectedCase.GeneralViewModel.Title = "Warehouse"
            Assert.True(undoChanges > 0)
            Assert.True(undo.CanExecute(Nothing))
            Assert.False(redo.CanExecute(Nothing))
            ' Undoing the only step empties the undo side and moves it to the redo side.
            undo.Execute(Nothing)
            Assert.False(undo.CanExecute(Nothing))
            Assert.True(redo.CanExecute(Nothing))
        End Sub

        <Fact>
        Public Sub SummaryShowsTheNewR1AfterAnEdit()
            Dim srCase = SelectedCase.SRCase
            Dim summary = CType(Boot.RegionManager.FillRegion("SummaryRegion", srCase).ActiveView, ISummaryViewModel)
            Dim oldR1 = srCase.R1
            ' Waits until the summary shows the case's R1 before the edit, so the later change can
            ' be put down to the edit alone.
            WaitFor(Function() summary.R1Total = oldR1)
            Dim publishedR1 As New List(Of Double)
            ' PublisherThread runs the handler on the editing thread during the publish, and it
            ' records the model's R1 at that moment; the last argument keeps the lambda
            ' subscribed.
            Boot.EventAggregator.GetEvent(Of PropertyChangedEvent)().Subscribe(Sub(m) publishedR1.Add(srCase.R1), ThreadOption.PublisherThread, True)
            Dim section = SelectedCase.LinesViewModel.LineViewModels(0).LineSectionViewModels(0)
            ' Halving the first section's length changes the line's exposure and so R1.
            section.LengthOfLine = section.LengthOfLine / 2
            Assert.NotEqual(oldR1, srCase.R1)
            ' Published once the model holds the edit, so subscribers read the new figures.
            Assert.Equal(srCase.R1, publishedR1.Last())
            ' The summary may catch up later than the publication, so the test waits for it.
            Assert.True(WaitFor(Function() summary.R1Total = srCase.R1))
        End Sub

        <Fact>
        Public Sub TooLongCaseNameIsAValidationErrorUntilShortened()
            Dim general = SelectedCase.GeneralViewModel
            Dim viewModel = CType(general, ViewModelBase)
            ' 151 characters counts as too long for the case name.
            general.CaseName = New String("x"c, 151)
            Assert.True(viewModel.HasErrors)
            ' GetErrors returns a non-generic IEnumerable; Cast lets Assert.Single check that
            ' exactly one error is held for CaseName.
            Assert.Single(viewModel.GetErrors("CaseName").Cast(Of Object)())
            general.CaseName = "Office"
            ' Errors follow the current value: a valid name clears HasErrors.
            Assert.False(viewModel.HasErrors)
        End Sub

    End Class

End Namespace
