Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Unity
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Tests

    Public Class ServicesTests
        Inherits TestProgram

        ''' <summary>The options as the program makes them, with the services of the current composition.</summary>
        Private Function Options() As OptionsViewModel
            ' Each call resolves a new options view model from the current container, so after
            ' Compose it reads the settings the way a new run would.
            Return Boot.Container.Resolve(Of OptionsViewModel)()
        End Function

        <Fact>
        Public Sub OptionsKeepTheLogosForTheNextRunOnlyAfterOK()
            Dim logo = Path.Combine(Folder, "logo.png")
            Dim largeLogo = Path.Combine(Folder, "large logo.png")
            ' The logo files are written empty; the test checks only the paths that are kept.
            File.WriteAllText(logo, "")
            File.WriteAllText(largeLogo, "")
            Dim shown = Options()
            ' The browse commands get their path from the open dialog, which answers with
            ' OpenAnswer.
            OpenAnswer = logo
            shown.BrowseCommand.Execute(Nothing)
            OpenAnswer = largeLogo
            shown.LargeBrowseCommand.Execute(Nothing)

            ' A new composition before OK shows no logo, so browsing alone keeps nothing.
            Compose()
            Assert.Equal("", Options().CompanyLogo)

            shown.OkCommand.Execute(Nothing)

            ' After OK and a new composition, both paths are read back.
            Compose()
            Dim again = Options()
            Assert.Equal(logo, again.CompanyLogo)
            Assert.Equal(largeLogo, again.LargeCompanyLogo)
        End Sub

        ''' <summary>
        ''' A reopened file goes on top once (whatever its case), the newest ten are kept, and the
        ''' next run lists them again.
        ''' </summary>
        <Fact>
        Public Sub TheRecentListPutsAReopenedFileOnTopOnceAndKeepsTheNewestTenForTheNextRun()
            Dim mru = Boot.Container.Resolve(Of IMRUService)()
            For i = 1 To 12
                mru.AddMRUItem(Path.Combine(Folder, "p" & i & ".srpx"))
            Next
            ' After twelve adds, the newest ten are p12 down to p3. Adding p5 again in other
            ' letter case moves it to the top under its new spelling and removes its old entry,
            ' which gives P5, p12 to p6, p4, p3.
            mru.AddMRUItem(Path.Combine(Folder, "P5.SRPX"))

            ' A new composition reads the list back from its file.
            Compose()
            Dim recent = Boot.Container.Resolve(Of IRecentDocumentsViewModel)()

            Assert.Equal({"P5.SRPX", "p12.srpx", "p11.srpx", "p10.srpx", "p9.srpx", "p8.srpx", "p7.srpx", "p6.srpx", "p4.srpx", "p3.srpx"},
                         recent.MRUViewModels.Select(Function(item) Path.GetFileName(item.FullPath)))
        End Sub

        ''' <summary>
        ''' CallerFilePath supplies this source file's path at compile time, so the search below
        ''' starts in the source tree rather than in the build output.
        ''' </summary>
        Private Shared Function ThisFile(<CallerFilePath> Optional FilePath As String = "") As String
            Return FilePath
        End Function

        <Fact>
        Public Sub EveryResourceTheCodeAsksForIsRealText()
            Dim resources = Boot.Container.Resolve(Of IResourceManagerService)()
            ' Only calls with two literal string arguments are matched, and each is reduced to a
            ' distinct "set/key" pair; calls with computed arguments are not found.
            Dim asked = Directory.GetFiles(Path.Combine(Path.GetDirectoryName(ThisFile()), "..", "src"), "*.vb", SearchOption.AllDirectories).
                SelectMany(Function(f) Regex.Matches(File.ReadAllText(f), "GetResourceString\(""(\w+)"",\s*""(\w+)""\)").Cast(Of Match)()).
                Select(Function(m) m.Groups(1).Value & "/" & m.Groups(2).Value).Distinct().ToList()
            ' If the pattern stopped matching, the list would be empty and the test would pass
            ' with nothing checked; requiring one known call guards against that.
            Assert.Contains("CoreFiles/EULA5", asked)

            Dim empty = asked.Where(Function(k) String.IsNullOrWhiteSpace(resources.GetResourceString(k.Split("/"c)(0), k.Split("/"c)(1)))).ToList()
            ' The designer class the views read must find the same set under its own name.
            empty.AddRange(GetType(StrikeRisk.Resources.CoreStrings).GetProperties(BindingFlags.Public Or BindingFlags.Static).
                Where(Function(p) p.PropertyType Is GetType(String) AndAlso String.IsNullOrWhiteSpace(CStr(p.GetValue(Nothing)))).
                Select(Function(p) "CoreStrings." & p.Name))

            ' The failure lists every key or property whose text is null, empty or white space.
            Assert.Empty(empty)
        End Sub

    End Class

End Namespace
