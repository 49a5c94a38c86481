Imports Unity
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Tests

    ''' <summary>
    ''' A case made by the program's ModelFactory, given two zones (inside, outside) and two lines,
    ''' reports the risk figures of RiskCalculator0 through its models.
    ''' </summary>
    Public Class ModelsTests
        Inherits TestProgram

        Private ReadOnly _Project As SRProject
        Private ReadOnly _Case As SRCase

        ''' <summary>
        ''' Inputs: Ng 4, Rho 400, CE 0.5, KS1 0.2, PB 0.1; primary structure 40 x 20 x 10, Cd 1.
        ''' Line 1: aerial 1000 m, 6 m high, Ct 1, SPDs 0.03, UW 2.5 kV, unshielded power line.
        ''' Line 2: buried 500 m, Ct 0.2, no SPD, UW 1.5 kV, telecom line screened 1 &lt; RS &lt;= 5.
        ''' Zone 1 inside, zone 2 outside with warning notices.
        ''' </summary>
        Public Sub New()
            Dim factory = Boot.Container.Resolve(Of IModelFactory)()
            _Project = factory.CreateProject(SR_STANDARD.EN_62305_2)
            _Case = _Project.Cases(0)
            _Case.Lines.Add(factory.CreateLine(SR_STANDARD.EN_62305_2))
            _Case.Zones.Add(factory.CreateZone(SR_STANDARD.EN_62305_2))

            With _Case
                .FlashDensityInputMode = 0 : .FlashDensity = 4 : .Rho = 400 : .CE = 0.5 : .KS1 = 0.2 : .PB = 0.1
            End With
            With _Case.Structures(0)
                .Shape = 0 : .Dimension1 = 40 : .Dimension2 = 20 : .Dimension3 = 10 : .Cd = 1
            End With
            With _Case.Lines(0)
                .Cdc = 1 : .KS3 = 1 : .UW = 2.5 : .IncomingLineShielding = 0 : .IncomingLineType = 0 : .PSPDe = 0.03 : .PSPDc = 0.03
                With .LineSections(0)
                    .TypeOfServiceToTheStructure = 0 : .LengthOfLine = 1000 : .HeightOfLine = 6 : .Ct = 1
                End With
            End With
            With _Case.Lines(1)
                .Cdc = 1 : .KS3 = 1 : .UW = 1.5 : .IncomingLineShielding = 2 : .IncomingLineType = 1 : .PSPDe = 1 : .PSPDc = 1
                With .LineSections(0)
                    .TypeOfServiceToTheStructure = 1 : .LengthOfLine = 500 : .Ct = 0.2
                End With
            End With
            With _Case.Zones(0)
                .ZoneLocation = 0 : .NumberOfPersonsInZone = 10 : .ru = 0.01 : .Lt1 = 0.01 : .rp = 0.5 : .rf = 0.01 : .hZ1 = 2
                .Lf1 = 0.1 : .Lo1 = 0.001 : .Lf2 = 0.01 : .Lo2 = 0.001 : .Lf3 = 0.1 : .Lt4 = 0.01 : .Lf4 = 0.2 : .Lo4 = 0.01 : .hZ4 = 1 : .KS2 = 0.25
            End With
            With _Case.Zones(1)
                .ZoneLocation = 1 : .NumberOfPersonsInZone = 2 : .ru = 0.001 : .Lt1 = 0.01 : .Lt4 = 0.001
                .Protection.WarningNotices = True
            End With
        End Sub

        Private Shared Sub Near(expected As Double, actual As Double, name As String)
            Assert.True(Math.Abs(expected - actual) <= 0.000000001 * Math.Abs(expected), $"{name}: expected {expected}, got {actual}")
        End Sub

        <Fact>
        Public Sub CaseReportsTheCalculatorsRisksPerZoneAndLine()
            Dim c = _Case
            Dim z1 = c.Zones(0), z2 = c.Zones(1), l1 = c.Lines(0), l2 = c.Lines(1)
            ' Worked by hand: ND = Ng Ad Cd 1E-6, NM = Ng (Am - Ad Cd) 1E-6, NL = Ng Al Cdc Ct 1E-6 with
            ' Al = (Lc - 3 (Ha + Hb)) 6 Hc aerial or sqrt(Rho) (Lc - 3 (Ha + Hb)) buried, Hb = 10;
            ' NI = Ng Ai CE Ct 1E-6 with Ai = 1000 Lc aerial or 25 sqrt(Rho) Lc buried.
            Dim ND = 4 * (800 + 6 * 10 * 60 + 9 * Math.PI * 100) * 0.000001
            Dim NM = 4 * (800 + 500 * 40 + 500 * 20 + 62500 * Math.PI - (800 + 6 * 10 * 60 + 9 * Math.PI * 100)) * 0.000001
            Dim NL1 = 4 * (1000 - 30) * 36 * 0.000001, NI1 = 4 * 1000000 * 0.5 * 0.000001
            Dim NL2 = 4 * 20 * (500 - 30) * 0.2 * 0.000001, NI2 = 4 * 25 * 20 * 500 * 0.5 * 0.2 * 0.000001
            ' PU = PV = PW = min(PSPD, PLD), PZ = min(PSPDc, PLI): line 1 0.03 throughout; line 2 PLD
            ' 0.8 and PLI 1 (1.5 kV). PC = 1 - (1 - 0.03) (1 - 1). KMS = KS1 KS2 KS3 1.5 / UW gives 0.03 and 0.05.
            Dim PM = 1 - (1 - 0.03) * (1 - Math.Min(1, 11.429 * 0.05 - 0.3))
            Dim LB1 = 0.5 * 2 * 0.01 * 0.1, LB2 = 0.5 * 0.01 * 0.01, LB3 = 0.5 * 0.01 * 0.1, LB4 = 0.5 * 0.01 * 0.2 * 1

            Near(ND * 0.1 * 0.001 * 0.01, z2.RAR1, "RAR1 outside")
            Assert.Equal(0.0, z1.RAR1)
            Near(ND * 0.1 * LB1, z1.RBR1, "RBR1")
            Assert.Equal(0.0, z2.RBR1)
            Near(ND * 1 * 0.001, z1.RCR1, "RCR1")
            Near(NM * PM * 0.001, z1.RMR1, "RMR1")
            Near(NL2 * 0.8 * 0.01 * 0.01, z1.RUR1(1), "RUR1 line 2")
            Assert.Equal(0.0, z2.RUR1(1))
            Near(NL1 * 0.03 * LB1, l1.R1RV, "R1RV line 1")
            Near((NI1 - NL1) * 0.03 * 0.001, l1.R1RZ, "R1RZ line 1")
            Near((NI2 - NL2) * 1 * 0.001, z1.RZR1(1), "RZR1 line 2")

            Dim R1Direct = ND * 0.1 * 0.00001 + ND * 0.1 * LB1 + ND * 0.001
            Dim R1Indirect = NM * PM * 0.001 + NL1 * 0.03 * (0.0001 + LB1 + 0.001) + (NI1 - NL1) * 0.03 * 0.001 +
                             NL2 * 0.8 * (0.0001 + LB1 + 0.001) + (NI2 - NL2) * 1 * 0.001
            Near(R1Direct, c.R1Direct, "R1Direct")
            Near(R1Indirect, c.R1Indirect, "R1Indirect")
            Near(R1Direct + R1Indirect, c.R1, "R1")
            Near(ND * 0.1 * LB2 + ND * 0.001, c.R2Direct, "R2Direct")
            Near(NM * PM * 0.001 + NL1 * 0.03 * (LB2 + 0.001) + (NI1 - NL1) * 0.03 * 0.001 + NL2 * 0.8 * (LB2 + 0.001) + (NI2 - NL2) * 1 * 0.001, c.R2Indirect, "R2Indirect")
            Near(ND * 0.1 * LB3 + (NL1 * 0.03 + NL2 * 0.8) * LB3, c.R3, "R3")
            Near(ND * 0.1 * 0.000001 + ND * 0.1 * LB4 + ND * 0.01, c.R4Direct, "R4Direct")
            Near(NM * PM * 0.01 + NL1 * 0.03 * (0.0001 + LB4 + 0.01) + (NI1 - NL1) * 0.03 * 0.01 +
                 NL2 * 0.8 * (0.0001 + LB4 + 0.01) + (NI2 - NL2) * 1 * 0.01, c.R4Indirect, "R4Indirect")
            Near(c.R4Direct + c.R4Indirect, c.R4, "R4")
        End Sub

        <Fact>
        Public Sub NtCountsThePersonsOfEveryZone()
            Assert.Equal(12, _Case.Nt)
            _Case.Zones(1).NumberOfPersonsInZone = 5
            Assert.Equal(15, _Case.Nt)
        End Sub

        <Fact>
        Public Sub DuplicatedCaseChangesIndependently()
            Dim r1 = _Case.R1
            Dim copy = CType(_Case.Clone(), SRCase)
            _Project.Cases.Add(copy)

            Assert.Equal(1, copy.Index)
            Assert.Same(copy, copy.Zones(0).SRCase)
            Assert.Same(copy, copy.Lines(1).LineSections(0).SRCase)
            Assert.Same(copy.Structures(0), copy.PrimaryStructure)
            Near(r1, copy.R1, "copy R1")

            copy.Structures(0).Dimension1 = 80
            copy.Zones(0).Protection.InsulationOfExposedConductor = True
            copy.Zones(1).Protection.WarningNotices = False

            Assert.Equal(40.0, _Case.Structures(0).Dimension1)
            Assert.True(_Case.Zones(1).Protection.WarningNotices)
            Assert.Equal(r1, _Case.R1)
            Assert.NotEqual(r1, copy.R1)
        End Sub

    End Class

End Namespace
