Imports System.IO
Imports StrikeRisk.BusinessObjects.Serialization
Imports StrikeRisk.DAL.Services
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    Public Class DALTests
        Inherits TestProgram

        Private ReadOnly _Repository As New SRDataRepository()

        ''' <summary>
        ''' Every table the code asks for, with the rows its stored indexes reach: RiskOfFire row 4
        ''' (explosion), zone shield row 6 and structure shield row 8 (mesh width), TableB3 up to the
        ''' user row (9 under standard 0, 5 otherwise), LPS levels 1 to 4, and the legacy import's
        ''' L1DueToFireOrPhysicalDamage index 39 under standard 0.
        ''' </summary>
        <Fact>
        Public Sub EveryTableTheCodeAsksForCoversTheIndexesItStores()
            Dim minimumRows As New Dictionary(Of String, Integer) From {
                {"ServiceLineDensityValues", 1}, {"StructureShieldValues", 9}, {"LightningProtectionSystem", 5},
                {"LocationRelativeToSurroundings", 1}, {"InternalWiringType", 1}, {"ConnectedEquipmentWithstand", 1},
                {"LineLocationRelativeToSurroundings", 4}, {"IncomingLineType", 1}, {"IncomingLineShielding", 1}, {"TypeOfServiceToTheStructure", 2},
                {"PresenceOfTransformer", 1}, {"FlashDensityInputMode", 2}, {"ZoneLocation", 2},
                {"TypeOfSoilOrFloor", 1}, {"RiskOfFireOrPhysicalDamage", 5}, {"FireProtectionSystem", 1},
                {"ShieldAtZoneBoundary", 7}, {"L1DueToSpecialHazard", 1}, {"L1DueToStepAndTouchVoltage", 1},
                {"L1DueToFireOrPhysicalDamage", 40}, {"L1DueToOvervoltage", 1}, {"L2DueToFireOrPhysicalDamage", 1},
                {"L2DueToOvervoltage", 1}, {"L3DueToFireOrPhysicalDamage", 1}, {"L4DueToSpecialHazard", 1},
                {"L4DueToStepAndTouchVoltage", 1}, {"L4DueToFireOrPhysicalDamage", 1}, {"L4DueToOvervoltage", 1}}
            Dim missing As New List(Of String)

            For Each standard In {0, 1}
                Dim tables = minimumRows.ToList()
                tables.Add(New KeyValuePair(Of String, Integer)("TableB3", If(standard = 0, 10, 6)))
                For Each entry In tables
                    Dim table = _Repository.GetSRTable(standard, entry.Key)
                    If table Is Nothing OrElse table.SRTableRows.Count < entry.Value Then
                        missing.Add(standard & "/" & entry.Key)
                    ElseIf table.SRTableRows.Where(Function(r, i) r.Index <> i OrElse String.IsNullOrEmpty(r.Caption)).Any() Then
                        missing.Add(standard & "/" & entry.Key & " (index or caption)")
                    End If
                Next
            Next

            Assert.Empty(missing)
        End Sub

        ''' <summary>
        ''' The rows are the same objects on every call, as the views select a row of the list
        ''' they were given; a table or row that is not there gives nothing.
        ''' </summary>
        <Fact>
        Public Sub LookupsGiveTheRowAtTheIndexAndNothingForWhatIsMissing()
            Dim row = _Repository.GetSRTable(0, "RiskOfFireOrPhysicalDamage").GetRowFromIndex(3)

            Assert.Same(_Repository.GetSRTable(0, "RiskOfFireOrPhysicalDamage").SRTableRows(3), row)
            Assert.Equal(3, row.Index)
            Assert.Equal(0.1, row.Value)
            Assert.Equal(0.01, _Repository.GetValueFromIndex(1, "TableB3", 4))
            Assert.Null(_Repository.GetSRTable(0, "TableB3").GetRowFromIndex(10))
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() _Repository.GetValueFromIndex(1, "TableB3", 6))
            Assert.Null(_Repository.GetSRTable(SR_STANDARD.NONE, "LineLocationRelativeToSurroundings"))
            Assert.Null(_Repository.GetSRTable(0, "NoSuchTable"))
        End Sub

        ''' <summary>
        ''' The rows whose value the user sets: LineViewModel's user-defined TableB3 row, the mesh
        ''' width rows of both shields, and the loss calculator's rows. The fixed rows next to them
        ''' are not.
        ''' </summary>
        <Fact>
        Public Sub UserRowsAreTheOnesTheCodeTreatsAsUserSpecified()
            Dim userRows = {Tuple.Create(0, "TableB3", 9), Tuple.Create(1, "TableB3", 5), Tuple.Create(0, "StructureShieldValues", 8),
                            Tuple.Create(1, "ShieldAtZoneBoundary", 6), Tuple.Create(0, "L1DueToFireOrPhysicalDamage", 38)}
            For Each userRow In userRows
                Assert.True(_Repository.GetSRTable(userRow.Item1, userRow.Item2).SRTableRows(userRow.Item3).UserSpecified, userRow.ToString())
            Next
            Assert.False(_Repository.GetSRTable(0, "TableB3").SRTableRows(5).UserSpecified)
            Assert.False(_Repository.GetSRTable(0, "L1DueToFireOrPhysicalDamage").SRTableRows(39).UserSpecified)
        End Sub

        ''' <summary>
        ''' An opened project takes its coefficients from the tables at its stored indexes, but keeps
        ''' the value of a user-specified row.
        ''' </summary>
        <Fact>
        Public Sub OpeningTakesCoefficientsFromTheTablesAtTheStoredIndexes()
            Dim c = NewProject().SRProject.Cases(0)
            With c.Zones(0)
                .RiskOfFireOrPhysicalDamage = 3 : .rf = 0.77
                .L1DueToFireOrPhysicalDamage = 38 : .Lf1 = 0.33
            End With
            c.Structures(0).Cd = 0.7
            c.Lines(0).Cdc = 0.7
            Dim file = Path.Combine(Folder, "Chosen rows.srpx")
            Assert.True(New ProjectXmlSerializer().Serialize(c.SRProject, file))

            Boot.CoreViewModel.TryOpenProject(file)

            Dim opened = CType(ActiveView, IProjectViewModel).SRProject.Cases(0)
            Assert.NotSame(c, opened)
            Assert.Equal(0.1, opened.Zones(0).rf)
            Assert.Equal(0.33, opened.Zones(0).Lf1)
            Assert.Equal(0.25, opened.Structures(0).Cd)
            Assert.Equal(0.25, opened.Lines(0).Cdc)
        End Sub

    End Class

End Namespace
