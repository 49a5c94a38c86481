Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums
Imports Unity

''' <summary>
''' The program as the bootstrapper composes it, with this test's answers for the dialogs and
''' message boxes.
''' </summary>
Public Class CompositionTests
    Implements IDisposable

    Private Class Answers
        Implements IMessageBoxService, IOpenFileDialogService, ISaveFileDialogService

        Public MessageBoxAnswer As GenericMessageBoxResult = GenericMessageBoxResult.No
        Public MessageCount As Integer
        Public SavePath As String = ""

        Public Function ShowMessage(Message As String, Caption As String, Button As GenericMessageBoxButton, Optional Icon As GenericMessageBoxIcon = GenericMessageBoxIcon.None) As GenericMessageBoxResult Implements IMessageBoxService.Show
            MessageCount += 1
            Return MessageBoxAnswer
        End Function

        Public Function ShowOpen(Title As String, Filter As String) As String Implements IOpenFileDialogService.Show
            Return ""
        End Function

        Public Function ShowSave(Title As String, Filter As String, Optional FileName As String = "") As String Implements ISaveFileDialogService.Show
            Return SavePath
        End Function
    End Class

    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "CompositionTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _SettingsFilePath As String = SettingsService.FilePath
    Private ReadOnly _MRUFilePath As String = MRUService.FilePath
    Private ReadOnly _Answers As New Answers()
    Private ReadOnly _Boot As Bootstrapper

    Public Sub New()
        Directory.CreateDirectory(_Folder)
        SettingsService.FilePath = Path.Combine(_Folder, "Settings.xml")
        MRUService.FilePath = Path.Combine(_Folder, "RecentFiles.xml")
        _Boot = New Bootstrapper(_Answers, _Answers, _Answers)
        _Boot.Run()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SettingsService.FilePath = _SettingsFilePath
        MRUService.FilePath = _MRUFilePath
        Directory.Delete(_Folder, True)
    End Sub

    Private ReadOnly Property ActiveView As Object
        Get
            Return _Boot.RegionManager.Regions("ApplicationRegion").ActiveView
        End Get
    End Property

    Private Function NewProject(Standard As SR_STANDARD) As ProjectViewModel
        _Boot.Container.Resolve(Of ITemplatesViewModel)().NewProjectCommand.Execute(CStr(CInt(Standard)))
        Return Assert.IsType(Of ProjectViewModel)(ActiveView)
    End Function

    <Fact>
    Public Sub StartShowsHome()
        Assert.IsType(Of HomeViewModel)(ActiveView)
    End Sub

    <Fact>
    Public Sub NewProjectSaveAsUndoAndCloseRunThroughTheGlobalCommands()
        Dim commands = _Boot.GlobalCommands
        Dim project = NewProject(SR_STANDARD.EN_62305_2)

        Assert.True(project.IsActive)
        Assert.Equal(project.SRProject.Cases.Count, project.CaseViewModels.Count)
        For i = 0 To project.CaseViewModels.Count - 1
            Assert.Same(project.SRProject.Cases(i), project.CaseViewModels(i).SRCase)
        Next
        ' The case reaches the calculator of its project's standard.
        Dim aCase = project.SRProject.Cases(0)
        Assert.Equal(SRProject.RiskCalculatorService.GetCalculator(SR_STANDARD.EN_62305_2).R1(aCase), aCase.R1)

        Dim general = project.CaseViewModels(0).GeneralViewModel
        Dim original = general.CaseName
        general.CaseName = "Edited"
        commands.UndoCommand.Execute(Nothing)
        Assert.Equal(original, aCase.CaseName)

        general.CaseName = "Edited"
        _Answers.SavePath = Path.Combine(_Folder, "Saved.srpx")
        commands.SaveAsCommand.Execute(Nothing)
        Assert.True(File.Exists(_Answers.SavePath))
        Assert.Equal(_Answers.SavePath, project.SRProject.Path)

        ' Saved: closing asks nothing.
        commands.CloseCommand.Execute(Nothing)
        Assert.Equal(0, _Answers.MessageCount)
        Assert.IsType(Of HomeViewModel)(ActiveView)
    End Sub

    <Fact>
    Public Sub CloseAndShutdownOfAChangedProjectAskAndFollowTheAnswer()
        Dim commands = _Boot.GlobalCommands
        Dim project = NewProject(SR_STANDARD.EN_62305_2)
        project.CaseViewModels(0).GeneralViewModel.CaseName = "Edited"

        _Answers.MessageBoxAnswer = GenericMessageBoxResult.Cancel
        commands.CloseCommand.Execute(Nothing)
        Assert.Same(project, ActiveView)
        Dim args As New CancelEventArgs()
        commands.ShutdownCommand.Execute(args)
        Assert.True(args.Cancel)
        Assert.Same(project, ActiveView)

        _Answers.MessageBoxAnswer = GenericMessageBoxResult.No
        args = New CancelEventArgs()
        commands.ShutdownCommand.Execute(args)
        Assert.False(args.Cancel)
        Assert.IsType(Of HomeViewModel)(ActiveView)
        Assert.Equal(3, _Answers.MessageCount)
    End Sub

    <Fact>
    Public Sub EachCaseSharesOneStructuresViewModelWithItsLines()
        Dim project = NewProject(SR_STANDARD.BS_EN_STD)
        _Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
        Dim field = GetType(LineViewModel).GetField("_StructuresViewModel", BindingFlags.NonPublic Or BindingFlags.Instance)

        For Each caseViewModel In project.CaseViewModels
            Dim line = caseViewModel.LinesViewModel.LineViewModels(0)
            Assert.Same(caseViewModel.StructuresViewModel, field.GetValue(line))
            Assert.Same(caseViewModel.SRCase, caseViewModel.StructuresViewModel.PrimaryStructure.SRCase)
        Next
        Assert.Equal(2, project.CaseViewModels.Count)
        Assert.NotSame(project.CaseViewModels(0).StructuresViewModel, project.CaseViewModels(1).StructuresViewModel)
    End Sub

End Class
