Imports System.IO
Imports Unity
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

' Settings and the recent list are files shared by every composition (closing a project saves the
' settings), so test classes must not compose the program at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' The program as the bootstrapper composes it, with its settings and recent list in a folder of
    ''' the test's own, and the test's answers for the message boxes and file dialogs.
    ''' </summary>
    Public MustInherit Class TestProgram
        Implements IDisposable, IMessageBoxService, IOpenFileDialogService, ISaveFileDialogService

        Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "StrikeRiskTests", Guid.NewGuid().ToString("N"))
        Private ReadOnly _SettingsFilePath As String = SettingsService.FilePath
        Private ReadOnly _MRUFilePath As String = MRUService.FilePath
        Protected Boot As Bootstrapper

        ''' <summary>What the message boxes answer, and the captions of those shown.</summary>
        Protected MessageBoxAnswer As GenericMessageBoxResult = GenericMessageBoxResult.No
        Protected ReadOnly Captions As New List(Of String)
        ''' <summary>What the open and save dialogs answer: "" is a cancelled dialog.</summary>
        Protected OpenAnswer As String = ""
        Protected SaveAnswer As String = ""

        Protected Sub New()
            Directory.CreateDirectory(Folder)
            SettingsService.FilePath = Path.Combine(Folder, "Settings.xml")
            MRUService.FilePath = Path.Combine(Folder, "RecentFiles.xml")
            Compose()
        End Sub

        ''' <summary>Composes the program (anew), as a start of it does.</summary>
        Protected Sub Compose()
            Boot = New Bootstrapper(Me, Me, Me)
            Boot.Run()
        End Sub

        Protected ReadOnly Property ActiveView As Object
            Get
                Return Boot.RegionManager.Regions("ApplicationRegion").ActiveView
            End Get
        End Property

        ''' <summary>A new project from the template of the standard, as the home screen makes it.</summary>
        Protected Function NewProject(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As ProjectViewModel
            Boot.Container.Resolve(Of ITemplatesViewModel)().NewProjectCommand.Execute(CStr(CInt(Standard)))
            Return Assert.IsType(Of ProjectViewModel)(ActiveView)
        End Function

        ''' <summary>Waits up to five seconds for what the program does in the background.</summary>
        Protected Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
            For i = 1 To 100
                If condition() Then Return True
                Threading.Thread.Sleep(50)
            Next
            Return condition()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            SettingsService.FilePath = _SettingsFilePath
            MRUService.FilePath = _MRUFilePath
            Directory.Delete(Folder, True)
        End Sub

        Private Function ShowMessage(Message As String, Caption As String, Button As GenericMessageBoxButton, Optional Icon As GenericMessageBoxIcon = GenericMessageBoxIcon.None) As GenericMessageBoxResult Implements IMessageBoxService.Show
            Captions.Add(Caption)
            Return MessageBoxAnswer
        End Function

        Private Function ShowOpen(Title As String, Filter As String) As String Implements IOpenFileDialogService.Show
            Return OpenAnswer
        End Function

        Private Function ShowSave(Title As String, Filter As String, Optional FileName As String = "") As String Implements ISaveFileDialogService.Show
            Return SaveAnswer
        End Function

    End Class

End Namespace
