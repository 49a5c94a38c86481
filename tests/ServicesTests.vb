Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Unity
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels

' Settings and the recent list are files shared by every composition (closing a project saves the
' settings), so test classes must not compose the program at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace Global.StrikeRisk.Tests

    Public Class ServicesTests
        Implements IDisposable

        Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "StrikeRiskServicesTests", Guid.NewGuid().ToString("N"))
        Private ReadOnly _SettingsFilePath As String = SettingsService.FilePath
        Private ReadOnly _MRUFilePath As String = MRUService.FilePath

        Public Sub New()
            Directory.CreateDirectory(_Folder)
            SettingsService.FilePath = Path.Combine(_Folder, "Settings.xml")
            MRUService.FilePath = Path.Combine(_Folder, "RecentFiles.xml")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SettingsService.FilePath = _SettingsFilePath
            MRUService.FilePath = _MRUFilePath
            Directory.Delete(_Folder, True)
        End Sub

        Private Class OpenFileDialogAnswer
            Implements IOpenFileDialogService
            Public Answer As String
            Public Function Show(Title As String, Filter As String) As String Implements IOpenFileDialogService.Show
                Return Answer
            End Function
        End Class

        Private Shared Function Compose(Dialog As IOpenFileDialogService) As Bootstrapper
            Dim boot As New Bootstrapper(OpenFileDialogService:=Dialog)
            boot.Run()
            Return boot
        End Function

        Private Shared Function CreateOptions(boot As Bootstrapper, Dialog As IOpenFileDialogService) As OptionsViewModel
            Return New OptionsViewModel(boot.Container.Resolve(Of ISettingsService)(), Dialog, boot.Container.Resolve(Of IResourceManagerService)())
        End Function

        <Fact>
        Public Sub OptionsKeepTheLogosForTheNextRunOnlyAfterOK()
            Dim logo = Path.Combine(_Folder, "logo.png")
            Dim largeLogo = Path.Combine(_Folder, "large logo.png")
            File.WriteAllText(logo, "")
            File.WriteAllText(largeLogo, "")
            Dim dialog As New OpenFileDialogAnswer With {.Answer = logo}
            Dim options = CreateOptions(Compose(dialog), dialog)
            options.BrowseCommand.Execute(Nothing)
            dialog.Answer = largeLogo
            options.LargeBrowseCommand.Execute(Nothing)

            Assert.Equal("", CreateOptions(Compose(dialog), dialog).CompanyLogo)

            options.OkCommand.Execute(Nothing)

            Dim again = CreateOptions(Compose(dialog), dialog)
            Assert.Equal(logo, again.CompanyLogo)
            Assert.Equal(largeLogo, again.LargeCompanyLogo)
        End Sub

        <Fact>
        Public Sub RecentFilesAreListedAgainAfterANewComposition()
            Dim first = Path.Combine(_Folder, "First.srpx")
            Dim second = Path.Combine(_Folder, "Second.srpx")
            Dim mru = Compose(Nothing).Container.Resolve(Of IMRUService)()
            mru.AddMRUItem(first)
            mru.AddMRUItem(second)

            Dim recent = Compose(Nothing).Container.Resolve(Of IRecentDocumentsViewModel)()

            Assert.Equal({second, first}, recent.MRUViewModels.Select(Function(item) item.FullPath))
        End Sub

        <Fact>
        Public Sub TheRecentListPutsAReopenedFileOnTopOnceAndKeepsTheNewestTen()
            Dim mru As New MRUService()
            For i = 1 To 12
                mru.AddMRUItem("p" & i & ".srpx")
            Next
            mru.AddMRUItem("P5.SRPX")

            Assert.Equal({"P5.SRPX", "p12.srpx", "p11.srpx", "p10.srpx", "p9.srpx", "p8.srpx", "p7.srpx", "p6.srpx", "p4.srpx", "p3.srpx"}, mru.MRUList)
        End Sub

        Private Shared Function ThisFile(<CallerFilePath> Optional FilePath As String = "") As String
            Return FilePath
        End Function

        <Fact>
        Public Sub EveryResourceTheCodeAsksForIsRealText()
            Dim resources = Compose(Nothing).Container.Resolve(Of IResourceManagerService)()
            Dim asked = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(ThisFile()), "..", "src"), "*.vb", SearchOption.AllDirectories).
                SelectMany(Function(f) Regex.Matches(File.ReadAllText(f), "GetResourceString\(""(\w+)"",\s*""(\w+)""\)").Cast(Of Match)()).
                Select(Function(m) m.Groups(1).Value & "/" & m.Groups(2).Value).Distinct().ToList()
            Assert.Contains("CoreFiles/EULA5", asked)

            Dim empty = asked.Where(Function(k) String.IsNullOrWhiteSpace(resources.GetResourceString(k.Split("/"c)(0), k.Split("/"c)(1)))).ToList()
            ' The designer class the views read must find the same set under its own name.
            empty.AddRange(GetType(StrikeRisk.Resources.CoreStrings).GetProperties(BindingFlags.Public Or BindingFlags.Static).
                Where(Function(p) p.PropertyType Is GetType(String) AndAlso String.IsNullOrWhiteSpace(CStr(p.GetValue(Nothing)))).
                Select(Function(p) "CoreStrings." & p.Name))

            Assert.Empty(empty)
        End Sub

    End Class

End Namespace
