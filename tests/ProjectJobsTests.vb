Imports System.ComponentModel
Imports System.IO
Imports Prism
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' The project jobs as a user runs them: open from the recent list, open through the dialog and
    ''' save in place, save when asked on shutdown, and insert, duplicate, select and remove cases.
    ''' </summary>
    Public Class ProjectJobsTests
        Inherits TestProgram

        ''' <summary>A new project with its first case named, saved as a file of its own, and closed.</summary>
        Private Function SavedProject(name As String) As String
            ' Each call makes a separate project, so several saved files can exist in one test.
            Dim project = NewProject()
            project.CaseViewModels(0).GeneralViewModel.CaseName = name
            ' The save dialog is answered with a path in the test folder, named after the case.
            SaveAnswer = Path.Combine(Folder, name & ".srpx")
            Boot.GlobalCommands.SaveAsCommand.Execute(Nothing)
            Boot.GlobalCommands.CloseCommand.Execute(Nothing)
            ' Closing must return to the home view before the path is handed back.
            Assert.IsAssignableFrom(Of IHomeViewModel)(ActiveView)
            Return SaveAnswer
        End Function

        Private Shared Function IsActive(viewModel As Object) As Boolean
            ' DirectCast throws if the view model does not implement IActiveAware.
            Return DirectCast(viewModel, IActiveAware).IsActive
        End Function

        <Fact>
        Public Sub TheRecentListShowsASavedProjectAndOpensIt()
            ' The home screen's list exists before the save, as it does in the running program.
            Dim recent = DirectCast(Boot.RegionManager.FillRegion("RecentDocumentsRegion").ActiveView, IRecentDocumentsViewModel)
            Dim file = SavedProject("Recent")

            ' The save must update the list while the home screen holds it, with the newest file
            ' first.
            Dim item = recent.MRUViewModels.First()
            Assert.Equal(file, item.FullPath)
            Assert.Equal("Recent.srpx", item.FileName)
            ' The command takes the path itself as its parameter.
            recent.OpenProjectCommand.Execute(item.FullPath)

            Dim project = Assert.IsType(Of ProjectViewModel)(ActiveView)
            Assert.Equal(file, project.SRProject.Path)
            Assert.Equal("Recent", project.CaseViewModels(0).GeneralViewModel.CaseName)
        End Sub

        <Fact>
        Public Sub AProjectOpenedThroughTheDialogSavesInPlaceWithoutAsking()
            Dim file = SavedProject("Original")
            ' The open dialog is answered with the saved file.
            OpenAnswer = file
            Boot.GlobalCommands.OpenCommand.Execute(Nothing)
            Dim project = Assert.IsType(Of ProjectViewModel)(ActiveView)

            project.CaseViewModels(0).GeneralViewModel.CaseName = "Changed"
            SaveAnswer = ""
            Boot.GlobalCommands.SaveCommand.Execute(Nothing)
            Boot.GlobalCommands.CloseCommand.Execute(Nothing)

            ' Captions stays empty through the save and the close, so neither job put up a
            ' message.
            Assert.Empty(Captions)
            Assert.IsAssignableFrom(Of IHomeViewModel)(ActiveView)
            ' The reopened file holds the changed name, which shows Save wrote to the path the
            ' project was opened from.
            Boot.CoreViewModel.TryOpenProject(file)
            Assert.Equal("Changed", DirectCast(ActiveView, ProjectViewModel).SRProject.Cases(0).CaseName)
        End Sub

        <Fact>
        Public Sub ShutdownSavesAChangedProjectWhenTheAnswerIsYesAndStaysWhenTheSaveIsCancelled()
            Dim project = NewProject()
            project.CaseViewModels(0).GeneralViewModel.Title = "Depot"
            MessageBoxAnswer = GenericMessageBoxResult.Yes

            Dim args As New CancelEventArgs()
            ' Answering Yes starts a save that cannot go ahead yet, so the shutdown is cancelled
            ' and the project stays open.
            Boot.GlobalCommands.ShutdownCommand.Execute(args)
            Assert.True(args.Cancel)
            Assert.Same(project, ActiveView)

            ' With a path to save to, the same Yes writes the file and lets the shutdown go
            ' through, closing the project.
            SaveAnswer = Path.Combine(Folder, "Shutdown.srpx")
            args = New CancelEventArgs()
            Boot.GlobalCommands.ShutdownCommand.Execute(args)
            Assert.False(args.Cancel)
            Assert.True(File.Exists(SaveAnswer))
            Assert.IsAssignableFrom(Of IHomeViewModel)(ActiveView)

            ' With only the home view left, the shutdown proceeds; the two captions come from the
            ' first two shutdowns.
            args = New CancelEventArgs()
            Boot.GlobalCommands.ShutdownCommand.Execute(args)
            Assert.False(args.Cancel)
            Assert.Equal(2, Captions.Count)
        End Sub

        <Fact>
        Public Sub CasesAreInsertedDuplicatedSelectedAndRemovedThroughTheCaseCommands()
            Dim commands = Boot.GlobalCommands
            Dim project = NewProject(SR_STANDARD.BS_EN_STD)
            Dim cases = project.SRProject.Cases
            Dim selected As New List(Of SRCase)
            ' Records every selected case on the editing thread, so the list shows how many
            ' selection events each change raised.
            Boot.EventAggregator.GetEvent(Of CaseSelectedEvent)().Subscribe(Sub(m) selected.Add(m.SRCase), Prism.Events.ThreadOption.PublisherThread, True)
            ' The only case of a project cannot be removed.
            Assert.False(commands.RemoveCaseCommand.CanExecute(Nothing))

            commands.InsertCaseCommand.Execute(Nothing)
            Assert.Equal("Case 2", cases(1).CaseName)
            Assert.Equal(0, cases(1).Standard)
            Assert.True(commands.RemoveCaseCommand.CanExecute(Nothing))

            project.SelectedIndex = 1
            ' One selection change publishes exactly one event, for the new case.
            Assert.Equal({cases(1)}, selected)
            Assert.Same(cases(1), project.SelectedCase)
            ' Activation moves from the old case's view model to the new one's.
            Assert.False(IsActive(project.CaseViewModels(0)))
            Assert.True(IsActive(project.CaseViewModels(1)))
            cases(1).Title = "Warehouse"

            ' Duplicate copies the selected case, title included, appends it at index 2 and ties
            ' it to the same project.
            commands.DuplicateCaseCommand.Execute(Nothing)
            Assert.Equal("Copy of Case 2", cases(2).CaseName)
            Assert.Equal("Warehouse", cases(2).Title)
            Assert.Same(project.SRProject, cases(2).SRProject)

            project.SelectedIndex = 2
            ' Removing the last case moves the selection back to index 1 and keeps the view models
            ' in step with the model cases.
            commands.RemoveCaseCommand.Execute(Nothing)
            Assert.Equal({"Case 2"}, cases.Skip(1).Select(Function(c) c.CaseName))
            Assert.Equal(1, project.SelectedIndex)
            Assert.True(IsActive(project.CaseViewModels(1)))
            Assert.Equal(cases, project.CaseViewModels.Select(Function(c) c.SRCase))

            project.SelectedIndex = 0
            ' Removing the first case leaves Case 2 at index 0; the selection stays 0 and
            ' activates it.
            commands.RemoveCaseCommand.Execute(Nothing)
            Assert.Equal({"Case 2"}, cases.Select(Function(c) c.CaseName))
            Assert.Equal(0, project.SelectedIndex)
            Assert.Same(cases(0), project.SelectedCase)
            Assert.True(IsActive(project.CaseViewModels(0)))
        End Sub

    End Class

End Namespace
