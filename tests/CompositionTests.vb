Imports System.ComponentModel
Imports System.Reflection
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' The program as the bootstrapper composes it: start, a new project, close and shutdown.
    ''' </summary>
    Public Class CompositionTests
        Inherits TestProgram

        <Fact>
        Public Sub StartNewProjectAndCloseRunThroughTheProgram()
            ' The program starts on the home view.
            Assert.IsType(Of HomeViewModel)(ActiveView)
            Dim project = NewProject()

            Assert.True(project.IsActive)
            ' One case view model per case, in the same order and wrapping the same objects.
            Assert.Equal(project.SRProject.Cases.Count, project.CaseViewModels.Count)
            For i = 0 To project.CaseViewModels.Count - 1
                Assert.Same(project.SRProject.Cases(i), project.CaseViewModels(i).SRCase)
            Next
            ' The case reaches the calculator of its project's standard.
            Dim aCase = project.SRProject.Cases(0)
            ' The case's stored R1 must equal what the EN 62305-2 calculator computes for it
            ' afresh.
            Assert.Equal(SRProject.RiskCalculatorService.GetCalculator(SR_STANDARD.EN_62305_2).R1(aCase), aCase.R1)

            ' Unchanged: closing asks nothing.
            Boot.GlobalCommands.CloseCommand.Execute(Nothing)
            ' No message box was shown.
            Assert.Empty(Captions)
            Assert.IsType(Of HomeViewModel)(ActiveView)

            ' The new command with no template opens a project of the default standard.
            Boot.CoreViewModel.TryNewProject()
            Assert.Equal(SR_STANDARD.BS_EN_STD, Assert.IsType(Of ProjectViewModel)(ActiveView).SRProject.Standard)
        End Sub

        <Fact>
        Public Sub CloseAndShutdownOfAChangedProjectAskAndFollowTheAnswer()
            Dim commands = Boot.GlobalCommands
            Dim project = NewProject()
            project.CaseViewModels(0).GeneralViewModel.CaseName = "Edited"

            MessageBoxAnswer = GenericMessageBoxResult.Cancel
            ' Cancel keeps the changed project open on close. On shutdown, the same answer sets
            ' Cancel on the event args and keeps the project as well.
            commands.CloseCommand.Execute(Nothing)
            Assert.Same(project, ActiveView)
            Dim args As New CancelEventArgs()
            commands.ShutdownCommand.Execute(args)
            Assert.True(args.Cancel)
            Assert.Same(project, ActiveView)

            MessageBoxAnswer = GenericMessageBoxResult.No
            args = New CancelEventArgs()
            commands.ShutdownCommand.Execute(args)
            ' No lets shutdown go ahead without saving and returns to the home view.
            Assert.False(args.Cancel)
            Assert.IsType(Of HomeViewModel)(ActiveView)
            ' One question each: the close, the cancelled shutdown and the allowed shutdown.
            Assert.Equal(3, Captions.Count)
        End Sub

        <Fact>
        Public Sub EachCaseSharesOneStructuresViewModelWithItsLines()
            Dim project = NewProject(SR_STANDARD.BS_EN_STD)
            Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
            ' Reads the private field by name, so renaming _StructuresViewModel breaks this test.
            Dim field = GetType(LineViewModel).GetField("_StructuresViewModel", BindingFlags.NonPublic Or BindingFlags.Instance)

            For Each caseViewModel In project.CaseViewModels
                Dim line = caseViewModel.LinesViewModel.LineViewModels(0)
                Assert.Same(caseViewModel.StructuresViewModel, field.GetValue(line))
                Assert.Same(caseViewModel.SRCase, caseViewModel.StructuresViewModel.PrimaryStructure.SRCase)
            Next
            Assert.Equal(2, project.CaseViewModels.Count)
            ' The sharing is per case: the two cases hold different structures view models.
            Assert.NotSame(project.CaseViewModels(0).StructuresViewModel, project.CaseViewModels(1).StructuresViewModel)
        End Sub

    End Class

End Namespace
