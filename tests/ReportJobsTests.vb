Imports System.ComponentModel
Imports System.Threading
Imports Unity
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' The report jobs (summary, details, project info, About, Options, risk calculation) through the
    ''' program as the bootstrapper composes it.
    ''' </summary>
    Public Class ReportJobsTests
        Inherits TestProgram

        ''' <summary>
        ''' Polls up to 200 times, 20 ms apart (about 4 s), then checks once more, so a condition
        ''' met during the last sleep still counts. Returns False instead of throwing, so callers
        ''' wrap it in Assert.True.
        ''' </summary>
        Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
            For i = 1 To 200
                If condition() Then Return True
                Thread.Sleep(20)
            Next
            Return condition()
        End Function

        ''' <summary>
        ''' CType throws if the region's active view is not a T.
        ''' </summary>
        Private Function FillRegion(Of T)(regionName As String, context As Object) As T
            Return CType(Boot.RegionManager.FillRegion(regionName, context).ActiveView, T)
        End Function

        <Fact>
        Public Sub SummaryAnnouncesTheFiguresOfEachSelectedCaseOnceComputed()
            Dim project = NewProject()
            Dim section = project.CaseViewModels(0).LinesViewModel.LineViewModels(0).LineSectionViewModels(0)
            ' Tripling the first case's line length before a second case is inserted gives the two
            ' cases different R1 figures, which is checked at the end.
            section.LengthOfLine = section.LengthOfLine * 3
            Boot.GlobalCommands.InsertCaseCommand.Execute(Nothing)
            Dim summary = FillRegion(Of SummaryViewModel)("SummaryRegion", project.SelectedCase)
            ' What a bound view shows: R1Total as read whenever the summary tells it changed.
            Dim shown As Double = -1
            ' An empty property name means every property changed, so it is treated as an update
            ' of R1Total too.
            AddHandler summary.PropertyChanged, Sub(sender, e) If e.PropertyName = "" OrElse e.PropertyName = "R1Total" Then shown = summary.R1Total

            ' The new case is selected first, then case 0 again, so each step changes the
            ' selection and the summary must follow it.
            For Each index In {1, 0}
                project.SelectedIndex = index
                Dim expected = project.SRProject.Cases(index).R1
                Assert.True(WaitFor(Function() shown = expected), $"case {index}: shown {shown}, expected {expected}")
                Thread.Sleep(100) ' the second update of this selection (its PropertyChangedEvent) ends too
            Next
            ' Different figures mean a summary stuck on one case cannot pass both rounds.
            Assert.NotEqual(project.SRProject.Cases(0).R1, project.SRProject.Cases(1).R1)
        End Sub

        <Fact>
        Public Sub DetailsListEachConsideredRiskPerLineWithOneColumnPerZone()
            Dim project = NewProject()
            Dim srCase = project.SRProject.Cases(0)
            Dim details = FillRegion(Of IDetailsViewModel)("DetailsRegion", srCase)
            ' The bound table is filled on the thread of the edit (the view's), one update at a time.
            Dim updates = 0, testThread = Thread.CurrentThread
            ' Only updates raised on the test thread are counted.
            AddHandler details.ValuesUpdated, Sub() If Thread.CurrentThread Is testThread Then updates += 1
            Dim rows = Function() details.DetailsDataTable.Rows.Cast(Of DataRow)().ToList()
            ' Before R4 is considered, the table holds eight rows, the R1 rows of the order below.
            Assert.Equal(8, rows().Count)
            Assert.Equal("Component", details.DetailsDataTable.Columns(2).ColumnName)

            ' Considering R4 adds a row for each R4 component.
            project.CaseViewModels(0).GeneralViewModel.ConsiderR4 = True

            ' The edit must refill the table in a single update.
            Assert.Equal(1, updates)
            Assert.Equal({"RA R1", "RB R1", "RC R1", "RM R1", "RA R4", "RB R4", "RC R4", "RM R4",
                          "RU R1", "RV R1", "RW R1", "RZ R1", "RU R4", "RV R4", "RW R4", "RZ R4"}, rows().Select(Function(r) CStr(r(2))))
            ' Columns 0 to 2 label the row, column 3 holds the line's or the case's figure, and
            ' column 4 the single zone's share.
            Assert.Equal(5, details.DetailsDataTable.Columns.Count)
            Dim line = srCase.Lines(0), zone = srCase.Zones(0)
            ' Rows 8 and 12 are RU R1 and RU R4 in the order asserted above.
            Dim ru1 = rows()(8), ru4 = rows()(12)
            Assert.StartsWith("R1", CStr(ru1(0)))
            Assert.StartsWith("R4", CStr(ru4(0)))
            Assert.NotEqual("", CStr(ru1(1)))
            Assert.Equal(line.R1RU, CDbl(ru1(3)))
            Assert.Equal(zone.RUR1(0), CDbl(ru1(4)))
            Assert.NotEqual(0.0, CDbl(ru1(4)))
            Assert.Equal(line.R4RU, CDbl(ru4(3)))
            ' Row 5 is RB R4; for a direct component, column 3 holds the case's figure.
            Assert.Equal(srCase.R4RB, CDbl(rows()(5)(3)))
            ' RA counts outside zones only: blank for this inside zone.
            Assert.True(IsDBNull(rows()(4)(4)))
        End Sub

        <Fact>
        Public Sub InfoEditsTheProjectAndFollowsTheNextOne()
            Dim first = NewProject().SRProject
            Dim info = FillRegion(Of IInfoViewModel)("InfoRegion", first)
            ' Editing through the view model writes the project directly.
            info.Client = "Client A"
            Assert.Equal("Client A", first.Client)
            Assert.Equal(first.Name, info.Name)
            Dim told As New List(Of String)
            AddHandler CType(info, INotifyPropertyChanged).PropertyChanged, Sub(sender, e) told.Add(e.PropertyName)
            SaveAnswer = IO.Path.Combine(Folder, "Info.srpx")
            Boot.GlobalCommands.SaveAsCommand.Execute(Nothing)
            ' The file's size and dates are shown once saved.
            Assert.True(told.Contains("") OrElse told.Contains("Size"))
            Assert.NotEqual("", info.Size)
            Assert.NotNull(info.Modified)

            Boot.GlobalCommands.CloseCommand.Execute(Nothing)
            Dim second = NewProject(SR_STANDARD.BS_EN_STD).SRProject

            ' The same Info view model is reused for the next project, so it must drop the old
            ' client and take the new project's name and standard.
            Assert.Same(info, FillRegion(Of IInfoViewModel)("InfoRegion", second))
            Assert.Equal("", info.Client)
            Assert.Equal(second.Name, info.Name)
            Assert.Equal(SR_STANDARD.BS_EN_STD, info.Standard)
        End Sub

        <Fact>
        Public Sub AboutShowsTheRunningVersionTheLicenceAndTheHistory()
            Dim settings = Boot.Container.Resolve(Of ISettingsService)()
            ' Built directly from the container's services, without a region.
            Dim about As New AboutViewModel(Boot.Container.Resolve(Of IResourceManagerService)(), settings, Boot.Container.Resolve(Of ILicenseService2)())
            ' ToString(4) gives all four parts of the version.
            Assert.Equal("Version " & settings.Version.ToString(4), about.Version)
            Assert.StartsWith("END USER LICENCE AGREEMENT", about.EULA)
            Assert.StartsWith("Version ", about.VersionHistory)
            Assert.Contains(settings.UserName, about.LicensedTo)
        End Sub

        <Fact>
        Public Sub RiskColoursChosenInOptionsReachTheOpenSummaryAndDetails()
            Dim srCase = NewProject().SRProject.Cases(0)
            Dim views As Object() = {FillRegion(Of ISummaryViewModel)("SummaryRegion", srCase), FillRegion(Of IDetailsViewModel)("DetailsRegion", srCase)}
            Dim told As New List(Of String)
            Dim testThread = Thread.CurrentThread
            For Each view In views
                ' Only notifications raised on the test thread are recorded.
                AddHandler CType(view, INotifyPropertyChanged).PropertyChanged,
                    Sub(sender, e) If Thread.CurrentThread Is testThread Then told.Add(sender.GetType().Name & "." & e.PropertyName)
            Next

            ' As the Options window's OK writes them.
            Dim settings = Boot.Container.Resolve(Of ISettingsService)()
            ' Written straight to the settings service; no view is refreshed by hand.
            settings.ExcessiveRiskColour = "#FF0000FF"
            settings.TolerableRiskColour = "#FF00FF00"

            ' The order is checked too: both views announce each colour before the next one is
            ' written.
            Assert.Equal({"SummaryViewModel.ExcessiveRiskColour", "DetailsViewModel.ExcessiveRiskColour",
                          "SummaryViewModel.TolerableRiskColour", "DetailsViewModel.TolerableRiskColour"}, told)
            Assert.Equal("#FF0000FF", CType(views(0), ISummaryViewModel).ExcessiveRiskColour)
            Assert.Equal("#FF00FF00", CType(views(1), IDetailsViewModel).TolerableRiskColour)
        End Sub

        ''' <summary>
        ''' Choices made on the environment, line section, line and zone tabs reach the members the
        ''' calculator of the project's standard reads: RZ = (NI - NL) PZ LZ with
        ''' NI = Ng 1000 Lc CE Ct 1E-6, NL = Ng (Lc - 3 (Ha + Hb)) 6 Hc Cdc Ct 1E-6 (aerial line).
        ''' </summary>
        <Theory>
        <InlineData(SR_STANDARD.BS_EN_STD)>
        <InlineData(SR_STANDARD.EN_62305_2)>
        Public Sub ChoicesOnTheTabsReachTheRisksUnderEachStandard(standard As SR_STANDARD)
            ' The theory runs once for each standard given in InlineData.
            Dim caseViewModel = NewProject(standard).CaseViewModels(0)
            Dim environment = caseViewModel.EnvironmentViewModel
            environment.FlashDensity = 4
            ' Row 3 supplies CE; the rows picked below supply Ct and the zone's loss factor.
            environment.ServiceLineDensitySelectedItem = environment.ServiceLineDensityTable.SRTableRows(3)
            Dim lineViewModel = caseViewModel.LinesViewModel.LineViewModels(0)
            Dim section = lineViewModel.LineSectionViewModels(0)
            section.PresenceOfTransformerSelectedItem = section.PresenceOfTransformerTable.SRTableRows(1)
            ' Set 2 is the index the expected PZ reads from TableB3 below.
            lineViewModel.CoordinatedSpdSet = 2
            Dim zone = caseViewModel.ZonesViewModel.ZoneViewModels(0)
            zone.L1DueToOvervoltageSelectedItem = zone.L1DueToOvervoltageTable.SRTableRows(1)

            Dim line = lineViewModel.SRLine
            ' The enum is compared as an Integer against the case's Standard.
            Assert.Equal(Of Integer)(standard, caseViewModel.SRCase.Standard)
            Dim Ng = 4.0, CE = environment.ServiceLineDensityTable.SRTableRows(3).Value, Ct = section.PresenceOfTransformerTable.SRTableRows(1).Value
            Dim NI = Ng * 1000 * section.LengthOfLine * CE * Ct * 0.000001
            ' Ha, Hb, Cdc and the line height are read from the models, so the expectation follows
            ' their current values.
            Dim NL = Ng * (section.LengthOfLine - 3 * (line.Ha + line.Hb)) * 6 * section.HeightOfLine * line.Cdc * Ct * 0.000001
            ' PZ is the smaller of the TableB3 value for the coordinated set and the line's PLI.
            Dim PZ = Math.Min(Boot.Container.Resolve(Of StrikeRisk.DAL.ISRDataRepository)().GetValueFromIndex(standard, "TableB3", 2), line.PLI)
            Dim expected = (NI - NL) * PZ * zone.L1DueToOvervoltageTable.SRTableRows(1).Value
            ' A positive figure keeps a zero result from passing by matching a zero expectation.
            Assert.True(expected > 0)
            ' Compared to 12 decimal places, both on the line and in the zone's first-line entry,
            ' so the risk must reach both.
            Assert.Equal(expected, line.R1RZ, 12)
            Assert.Equal(expected, caseViewModel.SRCase.Zones(0).RZR1(0), 12)
        End Sub

    End Class

End Namespace
