Imports System.IO
Imports Unity
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Serialization
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    Public Class SerializationTests
        Inherits TestProgram

        ''' <summary>
        ''' Looks the text up in the "CoreStrings" resource set through the composed resource
        ''' service, so the expected captions come from the same lookup the program uses rather than
        ''' from literal text.
        ''' </summary>
        Private Function CoreString(key As String) As String
            Return Boot.Container.Resolve(Of IResourceManagerService)().GetResourceString("CoreStrings", key)
        End Function

        ''' <summary>
        ''' Each call saves to its own GUID-named file in the test folder and returns that file's
        ''' text. Comparing two such texts checks every saved field at once, and the unique names
        ''' keep two calls from overwriting each other.
        ''' </summary>
        Private Function SavedText(project As SRProject) As String
            Dim file = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".srpx")
            Assert.True(New ProjectXmlSerializer().Serialize(project, file))
            Return IO.File.ReadAllText(file)
        End Function

        <Fact>
        Public Sub ProjectSavedAsOpensAgainWithTheSameCasesValuesAndRisks()
            Dim project = NewProject()
            Dim saved As SRProject = project.SRProject
            ' An edit through the view models: once saved, opening another project asks nothing.
            project.CaseViewModels(0).GeneralViewModel.CaseName = "First"
            ' The second case is added straight on the model, not through a view model, so the
            ' round trip also covers a case and zone made by the factory.
            saved.Cases.Add(Boot.Container.Resolve(Of IModelFactory)().CreateCase(SR_STANDARD.EN_62305_2))
            saved.Cases(1).CaseName = "Second"
            saved.Cases(1).FlashDensity = 4.2
            saved.Cases(1).Zones(0).Identification = "Office"
            saved.Cases(1).Zones(0).LOSS1.Np = 12
            ' Save As takes its path from this dialog answer, which the project is expected to
            ' adopt as its own path.
            SaveAnswer = Path.Combine(Folder, "Saved.srpx")

            Boot.GlobalCommands.SaveAsCommand.Execute(Nothing)
            Assert.Equal(SaveAnswer, saved.Path)
            ' Because the edit was saved, opening another project raises no message box; Captions
            ' is checked to be empty at the end.
            Boot.CoreViewModel.TryOpenProject(SaveAnswer)

            Dim opened As SRProject = CType(ActiveView, IProjectViewModel).SRProject
            ' The opened project must be a new object. Saving both projects again and comparing
            ' the texts shows the round trip lost or changed nothing.
            Assert.NotSame(saved, opened)
            Assert.Equal(SavedText(saved), SavedText(opened))
            Assert.Equal(2, opened.Cases.Count)
            ' Back-references are rebuilt on the opened objects: the case points at the opened
            ' project, and the zone at its own case.
            Assert.Same(opened, opened.Cases(1).SRProject)
            Assert.Same(opened.Cases(1), opened.Cases(1).Zones(0).SRCase)
            ' R1 to R4 are worked out from the inputs. Equal risks for both cases show that the
            ' values read back also give the same results.
            For i = 0 To 1
                Assert.Equal(saved.Cases(i).R1, opened.Cases(i).R1)
                Assert.Equal(saved.Cases(i).R2, opened.Cases(i).R2)
                Assert.Equal(saved.Cases(i).R3, opened.Cases(i).R3)
                Assert.Equal(saved.Cases(i).R4, opened.Cases(i).R4)
            Next
            Assert.Equal(SaveAnswer, Boot.Container.Resolve(Of IMRUService)().MRUList.First())
            Assert.Empty(Captions)
        End Sub

        <Fact>
        Public Sub LegacyProjectImportsEachCaseFileFoundFromItsFolder()
            Directory.CreateDirectory(Path.Combine(Folder, "Cases"))
            Dim srp = Path.Combine(Folder, "Legacy.srp")
            ' The project names its case files by paths relative to its own folder, one in a
            ' "Cases" subfolder and one beside it. VB does not escape "\n", so the Address holds a
            ' literal backslash-n, which is expected back as a newline.
            IO.File.WriteAllText(srp,
                "<SR1Project><Name>Depot</Name><Address>1 Road\nTown</Address><Reference>R-7</Reference><Notes>n</Notes>" &
                "<Title>Client Ltd</Title><Author>A. Engineer</Author><CaseReferences>" &
                "<SR1CaseReference><Path>" & Path.Combine("Cases", "one.xml") & "</Path></SR1CaseReference>" &
                "<SR1CaseReference><Path>two.xml</Path></SR1CaseReference></CaseReferences></SR1Project>")
            IO.File.WriteAllText(Path.Combine(Folder, "Cases", "one.xml"),
                "<SR1Case><Name>Existing</Name><ConsiderR1>true</ConsiderR1><Shield>1</Shield>" &
                "<Environment><FlashDensity>5</FlashDensity><Rho>500</Rho><TableA1b>2</TableA1b><TableA4>1</TableA4></Environment>" &
                "<Protection><TableB2>3</TableB2></Protection>" &
                "<Structures><SR1Structure><Identification>Main</Identification><Dimension1>40</Dimension1><Dimension2>20</Dimension2><Dimension3>10</Dimension3><TableA1a>1</TableA1a></SR1Structure></Structures>" &
                "<Lines><SR1Line><Identification>Power</Identification><RemoteStructure>0</RemoteStructure><Lc>800</Lc><Hc>6</Hc><TableB3>2</TableB3></SR1Line></Lines>" &
                "<Zones><SR1Zone><Identification>Hall</Identification><Location>1</Location><Lt1>0.01</Lt1><PAb>0.01</PAb><PAe>1</PAe><TableC1b>38</TableC1b>" &
                "<LOSS0><Np>5</Np><Nt>50</Nt><Tp>2000</Tp></LOSS0></SR1Zone></Zones></SR1Case>")
            ' This case file leaves out most elements and has an empty SR1Line, so the import must
            ' still build a complete case from very little.
            IO.File.WriteAllText(Path.Combine(Folder, "two.xml"),
                "<SR1Case><Name>Protected</Name><Environment><FlashDensity>12</FlashDensity></Environment>" &
                "<Structures><SR1Structure><Identification>Store</Identification></SR1Structure></Structures><Lines><SR1Line /></Lines>" &
                "<Zones><SR1Zone><Identification>Store</Identification><TableC1b>40</TableC1b></SR1Zone></Zones></SR1Case>")

            Boot.CoreViewModel.TryOpenProject(srp)

            Dim project As SRProject = CType(ActiveView, IProjectViewModel).SRProject
            ' Cases follow the order of the references. The path is expected as the bare name
            ' "Legacy", and the client is taken from Title.
            Assert.Equal({"Existing", "Protected"}, project.Cases.Select(Function(c) c.CaseName))
            Assert.Equal(0, project.Standard)
            Assert.Equal("Legacy", project.Path)
            Assert.Equal("Client Ltd", project.Client)
            Assert.Equal("1 Road" & vbNewLine & "Town", project.Address)
            Dim first = project.Cases(0)
            Assert.True(first.ConsiderR1)
            ' The legacy densities 5 and 12 are expected as 0.5 and 3.0, compared to nine decimal
            ' places, so the import converts the values rather than copying them.
            Assert.Equal(0.5, first.FlashDensity, 9)
            Assert.Equal(3.0, project.Cases(1).FlashDensity, 9)
            Assert.Equal(3, first.LightningProtectionSystem)
            Assert.Equal("Main", first.Structures.Single().Identification)
            Assert.Equal(2, first.Structures(0).LocationRelativeToSurroundings)
            Assert.Equal(40.0, first.Structures(0).Dimension1)
            ' A legacy RemoteStructure of 0 is expected as a connected index of -1.
            Assert.Equal(-1, first.Lines.Single().ConnectedRemoteStructureIndex)
            Assert.Equal(800.0, first.Lines(0).LineSections(0).LengthOfLine)
            Assert.Equal("Hall", first.Zones.Single().Identification)
            Assert.True(first.Zones(0).Protection.InsulationOfExposedConductor)
            ' The legacy TableC1b values 38 and 40 are expected as 39 and 38, which fixes both
            ' outcomes of the import.
            Assert.Equal(39, first.Zones(0).L1DueToFireOrPhysicalDamage)
            Assert.Equal(38, project.Cases(1).Zones(0).L1DueToFireOrPhysicalDamage)
            Assert.Equal(5, first.Zones(0).LOSS0.Np)
            ' The legacy file itself goes on top of the recent list.
            Assert.Equal(srp, Boot.Container.Resolve(Of IMRUService)().MRUList.First())
        End Sub

        <Fact>
        Public Sub SampleBesideTheProgramOpens()
            ' Takes the first .SRPX file in the Samples folder beside the test binaries; if the
            ' folder holds none, First throws and the test fails.
            Dim sample = Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples"), "*.SRPX").First()

            ' The sample opens through the same command the home screen uses. Its path is expected
            ' to be only the file name, and an R1 above zero shows the risks were worked out.
            Boot.Container.Resolve(Of IRecentDocumentsViewModel)().SampleProjectCommand.Execute(sample)

            Dim project As SRProject = CType(ActiveView, IProjectViewModel).SRProject
            Assert.Equal(Path.GetFileName(sample), project.Path)
            Assert.NotEmpty(project.Cases)
            Assert.True(project.Cases(0).R1 > 0)
            Assert.Empty(Captions)
        End Sub

        <Fact>
        Public Sub MissingDamagedAndOtherFilesShowTheirMessageAndOpenNothing()
            ' The view shown before is kept, so the test can check at the end that no failed open
            ' replaced it.
            Dim home = ActiveView
            Dim other = Path.Combine(Folder, "notes.txt")
            IO.File.WriteAllText(other, "not a project")
            Dim damaged = Path.Combine(Folder, "damaged.srpx")
            ' The XML is never closed, so reading it fails.
            IO.File.WriteAllText(damaged, "<SRProject><Cases>")
            ' A legacy project whose case file is damaged.
            Dim srp = Path.Combine(Folder, "Legacy.srp")
            ' The project file itself is valid and only its case file is damaged, so a failure
            ' inside a referenced case must also be reported.
            IO.File.WriteAllText(srp, "<SR1Project><CaseReferences><SR1CaseReference><Path>one.xml</Path></SR1CaseReference></CaseReferences></SR1Project>")
            IO.File.WriteAllText(Path.Combine(Folder, "one.xml"), "<SR1Case><Name>")

            ' Only the missing file gets the file-not-found caption. The other four opens,
            ' including the sample open of the damaged file, each show the error-opening caption,
            ' and none of the files enters the recent list.
            Boot.CoreViewModel.TryOpenProject(Path.Combine(Folder, "missing.srpx"))
            Boot.CoreViewModel.TryOpenProject(other)
            Boot.CoreViewModel.TryOpenProject(damaged)
            Boot.CoreViewModel.TryOpenProject(srp)
            Boot.CoreViewModel.TrySampleProject(damaged)

            Dim errorOpening = CoreString("CoreViewModel_ErrorOpeningCaption")
            Assert.Equal({CoreString("CoreViewModel_FileNotFoundCaption"), errorOpening, errorOpening, errorOpening, errorOpening}, Captions)
            Assert.Same(home, ActiveView)
            Assert.Empty(Boot.Container.Resolve(Of IMRUService)().MRUList)
        End Sub

    End Class

End Namespace
