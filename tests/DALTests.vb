Imports StrikeRisk.BusinessObjects.Buider
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.DAL
Imports StrikeRisk.DAL.Services
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    Public Class DALTests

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
                {"IncomingLineType", 1}, {"IncomingLineShielding", 1}, {"TypeOfServiceToTheStructure", 2},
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
                If standard = 0 Then tables.Add(New KeyValuePair(Of String, Integer)("LineLocationRelativeToSurroundings", 1))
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

        <Fact>
        Public Sub ATableAStandardLacksGivesNothing()
            Assert.Null(_Repository.GetSRTable(1, "LineLocationRelativeToSurroundings"))
            Assert.NotNull(_Repository.GetSRTable(0, "LineLocationRelativeToSurroundings"))
            Assert.Null(_Repository.GetSRTable(0, "NoSuchTable"))
        End Sub

        ''' <summary>
        ''' The rows are the same objects on every call, as the views select a row of the list
        ''' they were given.
        ''' </summary>
        <Fact>
        Public Sub RowAndValueFromIndexAreTheRowAtThatIndex()
            Dim row = _Repository.GetSRTable(0, "RiskOfFireOrPhysicalDamage").GetRowFromIndex(3)

            Assert.Same(_Repository.GetSRTable(0, "RiskOfFireOrPhysicalDamage").SRTableRows(3), row)
            Assert.Equal(3, row.Index)
            Assert.Equal(0.1, row.Value)
            Assert.Equal(0.01, _Repository.GetValueFromIndex(1, "TableB3", 4))
            Assert.Null(_Repository.GetSRTable(0, "TableB3").GetRowFromIndex(10))
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() _Repository.GetValueFromIndex(1, "TableB3", 6))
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

        Private Class KeyResources
            Implements IResourceManagerService
            Public Function GetResourceString(ResourceSet As String, Key As String) As String Implements IResourceManagerService.GetResourceString
                Return Key
            End Function
        End Class

        ''' <summary>
        ''' Builds zones with risk of fire row 3 and the user-specified L1 fire row 38, each with a
        ''' value of its own that is not the table's.
        ''' </summary>
        Private Class ChosenRowsZoneBuilder
            Implements IZoneBuilder
            Private ReadOnly _ZoneBuilder As New ZoneBuilder()
            Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements IZoneBuilder.Reset
                _ZoneBuilder.Reset(Standard)
            End Sub
            Public Function withIdentification(Identification As String) As IZoneBuilder Implements IZoneBuilder.withIdentification
                _ZoneBuilder.withIdentification(Identification)
                Return Me
            End Function
            Public Function build() As SRZone Implements IZoneBuilder.build
                Dim zone = _ZoneBuilder.build()
                zone.RiskOfFireOrPhysicalDamage = 3 : zone.rf = 0.77
                zone.L1DueToFireOrPhysicalDamage = 38 : zone.Lf1 = 0.33
                Return zone
            End Function
        End Class

        ''' <summary>
        ''' The builders store index 0 for the locations: Cd and, where the standard has the line
        ''' location table, Cdc come from row 0 (0.25); standard 1 lacks it, so Cdc keeps the
        ''' builder's 1.
        ''' </summary>
        <Theory>
        <InlineData(0, 0.25)>
        <InlineData(1, 1.0)>
        Public Sub CreateProjectTakesCoefficientsFromTheTablesAtTheStoredIndexes(standard As Integer, expectedCdc As Double)
            Dim factory As New ModelFactory(New ProjectBuilder(), New CaseBuilder(), New StructureBuilder(), New LineBuilder(),
                                            New ChosenRowsZoneBuilder(), New LineSectionBuilder(), New KeyResources(), _Repository)

            Dim c = factory.CreateProject(CType(standard, SR_STANDARD)).Cases(0)

            Assert.Equal(0.1, c.Zones(0).rf)
            Assert.Equal(0.33, c.Zones(0).Lf1)
            Assert.Equal(0.25, c.Structures(0).Cd)
            Assert.Equal(expectedCdc, c.Lines(0).Cdc)
        End Sub

    End Class

End Namespace
