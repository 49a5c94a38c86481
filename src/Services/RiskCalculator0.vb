' Computes four risk totals, R1 to R4, for an SRCase by walking its zones, lines and line sections
' and multiplying event counts by probabilities and loss factors. Each total is a direct part
' summed over zones plus an indirect part. In the indirect part, the line-driven components sum
' over every line and, within each line, over every zone of that line's case. Zone components
' always take their event counts (ND, NM) from the case's primary structure. Zone location decides
' which terms apply: the A terms count only for zones outside the structure, and every other term
' only for zones inside. Nothing is cached, so values such as NL, NDa and NI are recomputed for
' every zone-line pair on each call.
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.DAL

Namespace Services
  ''' <summary>
  ''' Holds no state apart from the repository reference, so one instance can evaluate any number of
  ''' cases; PV, PEB, PSPD, PLD and CLD are Overridable so a subclass can replace them.
  ''' </summary>
  Public Class RiskCalculator0
    Implements IRiskCalculator

    Private ReadOnly _SRDataRepository As ISRDataRepository
    ''' <summary>
    ''' The repository is only stored and returned through the SRDataRepository property; Nothing is
    ''' not rejected here.
    ''' </summary>
    Public Sub New(SRDataRepository As ISRDataRepository)
      _SRDataRepository = SRDataRepository
    End Sub
    Public ReadOnly Property SRDataRepository As ISRDataRepository Implements IRiskCalculator.SRDataRepository

      Get
        Return _SRDataRepository
      End Get

    End Property

#Region "Intermediate Impact Variables"

    Public Function Ai(c As SRCase) As Double Implements IRiskCalculator.Ai
      ' Sums the per-line totals, which in turn sum their sections, so a case with no lines gives
      ' 0.
      Return Aggregate l In c.Lines Into Sum(Ai(l))
    End Function

    Public Function Ai(l As SRLine) As Double Implements IRiskCalculator.Ai
      Return Aggregate ls In l.LineSections Into Sum(Ai(ls))
    End Function

    ''' <summary>
    ''' Overhead sections scale length by 1000, and buried sections by 25 times the square root of
    ''' the case's Rho. For example, Rho 400 and length 2 gives 25*20*2 = 1000. Any other service
    ''' type leaves ai_ at its default of 0.
    ''' </summary>
    Public Function Ai(ls As SRLineSection) As Double Implements IRiskCalculator.Ai
      Dim ai_ As Double
      Select Case ls.TypeOfServiceToTheStructure
        Case ServiceType.OverheadService
          ai_ = ls.LengthOfLine * 1000
        Case ServiceType.BuriedService
          ai_ = 25 * Math.Sqrt(ls.SRCase.Rho) * ls.LengthOfLine
      End Select
      ' A negative length would give a negative area, so it is clamped to 0 and cannot reduce the
      ' line or case sum.
      If ai_ < 0 Then
        ai_ = 0
      End If
      Return ai_
    End Function

#End Region

#Region "Intermediate Loss Variables"

#Region "R1"

#Region "R1"
    ''' <summary>
    ''' Both halves are recomputed from the model on every call; callers that need the direct and
    ''' indirect values separately should call R1Direct and R1Indirect rather than subtracting.
    ''' </summary>
    Public Function R1(c As SRCase) As Double Implements IRiskCalculator.R1
      Return R1Direct(c) + R1Indirect(c)
    End Function

    ''' <summary>
    ''' R1 direct risk uses all three zone components A, B and C; compare R2, which drops A, and R3,
    ''' which keeps only B.
    ''' </summary>
    Public Function R1Direct(c As SRCase) As Double Implements IRiskCalculator.R1Direct
      Return R1RA(c) + R1RB(c) + R1RC(c)
    End Function
    ''' <summary>
    ''' R1 indirect risk uses the zone component M plus the four line components U, V, W and Z.
    ''' </summary>
    Public Function R1Indirect(c As SRCase) As Double Implements IRiskCalculator.R1Indirect
      Return R1RM(c) + R1RU(c) + R1RV(c) + R1RW(c) + R1RZ(c)
    End Function

#End Region

#Region "RxR1 Summations"

    Public Function R1RA(c As SRCase) As Double Implements IRiskCalculator.R1RA
      ' Every zone is passed in, and RAR1 itself returns 0 for zones that are not outside, so the
      ' location filter lives in the per-zone method, not here.
      Return Aggregate z In c.Zones Into Sum(RAR1(z))
    End Function

    Public Function R1RB(c As SRCase) As Double Implements IRiskCalculator.R1RB
      Return Aggregate z In c.Zones Into Sum(RBR1(z))
    End Function
    Public Function R1RC(c As SRCase) As Double Implements IRiskCalculator.R1RC
      Return Aggregate z In c.Zones Into Sum(RCR1(z))
    End Function
    Public Function R1RM(c As SRCase) As Double Implements IRiskCalculator.R1RM
      Return Aggregate z In c.Zones Into Sum(RMR1(z))
    End Function
    Public Function R1RU(c As SRCase) As Double Implements IRiskCalculator.R1RU
      ' Goes case, then line, then zone: each per-line overload sums over the zones of that line's
      ' own case, so each zone-line pair contributes exactly once.
      Return Aggregate l In c.Lines Into Sum(R1RU(l))
    End Function
    Public Function R1RV(c As SRCase) As Double Implements IRiskCalculator.R1RV
      Return Aggregate l In c.Lines Into Sum(R1RV(l))
    End Function
    Public Function R1RW(c As SRCase) As Double Implements IRiskCalculator.R1RW
      Return Aggregate l In c.Lines Into Sum(R1RW(l))
    End Function
    Public Function R1RZ(c As SRCase) As Double Implements IRiskCalculator.R1RZ
      Return Aggregate l In c.Lines Into Sum(R1RZ(l))
    End Function

#End Region


#Region "Intermediate Variables 1"

    ''' <summary>
    ''' Only zones outside the structure carry the A component; inside zones and any other location
    ''' give 0.
    ''' </summary>
    Public Function RAR1(z As SRZone) As Double Implements IRiskCalculator.RAR1
      Dim rar1_ As Double
      If z.ZoneLocation = ZoneLocations.OutsideStructure Then
        rar1_ = ND(z.SRCase.PrimaryStructure) * PA(z) * LAR1(z)
      Else
        rar1_ = 0
      End If
      Return rar1_
    End Function

    Public Function ND(s As SRStructure) As Double Implements IRiskCalculator.ND
      ' Ad is taken from s, Ng from s.SRCase, but Cd always comes from the case's primary
      ' structure, whatever s is. Example: Ng 4, Ad 7227.43, Cd 1 gives 4*7227.43*1e-6 ≈ 0.0289.
      Return Ng(s.SRCase) * Ad(s) * s.SRCase.PrimaryStructure.Cd * (10 ^ -6)
    End Function

    Public Function LAR1(z As SRZone) As Double Implements IRiskCalculator.LAR1
      ' Same formula as LUR1; change both together if the A and U losses should stay equal.
      Return z.rt * z.Lt1
    End Function

    Public Function PA(z As SRZone) As Double Implements IRiskCalculator.PA
      ' Uses only the zone's protection settings; see the SRProtection overload for the factor
      ' product.
      Return PA(z.Protection)
    End Function
#End Region

#Region "IntermediateVariables 2"
    ''' <summary>
    ''' The area depends on Shape and the meaning of Dimension1 to Dimension4 changes per shape;
    ''' unknown shapes give 0, which zeroes every ND-based component.
    ''' </summary>
    Public Function Ad(s As SRStructure) As Double Implements IRiskCalculator.Ad
      Dim ad_ As Double
      Select Case s.Shape
        Case StructureShape.rctangular
          ' Example with Dimension1 40, Dimension2 20, Dimension3 10: 800 + 6*10*60 + 9π*100 ≈ 800
          ' + 3600 + 2827.43 = 7227.43.
          ad_ = s.Dimension1 * s.Dimension2 + 6 * s.Dimension3 * (s.Dimension1 + s.Dimension2) + 9 * Math.PI * s.Dimension3 ^ 2
        Case StructureShape.LShape
          ' When Dimension4 exceeds Dimension3 by more than Dimension2/6, the area is built around
          ' Dimension4 alone. Otherwise the base footprint is used plus a strip for the Dimension4
          ' - Dimension3 difference. The T-shape branch below applies the same test.
          If s.Dimension4 - s.Dimension3 > s.Dimension2 / 6 Then
            ad_ = s.Dimension1 * 6 * s.Dimension4 + Math.PI * (3 * s.Dimension4) ^ 2
          Else
            ad_ = s.Dimension1 * s.Dimension2 + 6 * s.Dimension1 * s.Dimension3 + 6 * s.Dimension2 * s.Dimension3 + Math.PI * (3 * s.Dimension3) ^ 2 + s.Dimension2 * 3 * (s.Dimension4 - s.Dimension3)
          End If
        Case StructureShape.TShape
          If s.Dimension4 - s.Dimension3 > s.Dimension2 / 6 Then
            ad_ = (s.Dimension1 - s.Dimension2) * 6 * s.Dimension4 + Math.PI * (3 * s.Dimension4) ^ 2
          Else
            ad_ = s.Dimension1 * s.Dimension2 + 6 * s.Dimension1 * s.Dimension3 + 6 * s.Dimension2 * s.Dimension3 + Math.PI * (3 * s.Dimension3) ^ 2
          End If
        Case StructureShape.circular
          ' Dimension1 is halved before adding 3*Dimension2. Example: Dimension1 20 and Dimension2
          ' 10 give π*(10+30)^2 = 1600π ≈ 5026.5.
          ad_ = Math.PI * (s.Dimension1 / 2 + 3 * s.Dimension2) ^ 2
        Case StructureShape.userDefined
          ' For user-defined shapes, Dimension1 is taken as the finished area with no geometry
          ' applied.
          ad_ = s.Dimension1
        Case Else
          ad_ = 0
      End Select
      Return ad_
    End Function

    ''' <summary>
    ''' FlashDensityInputMode picks how FlashDensity is read. Mode 0 uses it unchanged, mode 1
    ''' divides it by 10, and any other mode gives 0, which zeroes every ND, NM, NL, NI and NDa
    ''' value.
    ''' </summary>
    Public Function Ng(c As SRCase) As Double Implements IRiskCalculator.Ng
      Dim Ng_ As Double
      Select Case c.FlashDensityInputMode
        Case 0
          Ng_ = c.FlashDensity
        Case 1
          ' Example: FlashDensity 123 in mode 1 gives 12.3. The result is rounded to two decimals
          ' with midpoint values rounded away from zero.
          Ng_ = Math.Round((c.FlashDensity / 10), 2, MidpointRounding.AwayFromZero)
        Case Else
          Ng_ = 0
      End Select
      Return Ng_
    End Function


    Public Function Nt(c As SRCase) As Integer Implements IRiskCalculator.Nt
      ' Integer sum of persons across all zones; an empty Zones collection gives 0.
      Return Aggregate z In c.Zones Into Sum(z.NumberOfPersonsInZone)
    End Function

    Public Function PA(p As SRProtection) As Double Implements IRiskCalculator.PA
      ' The four factors multiply, so each active measure scales the result. Example: insulation
      ' and warning notices only gives 0.01*1*0.1*1 = 0.001.
      Return 1 * PAb(p) * PAc(p) * PAd(p) * PAe(p)
    End Function

    Public Function PAb(p As SRProtection) As Double Implements IRiskCalculator.PAb
      Dim PAb_ As Double
      If p.InsulationOfExposedConductor = True Then
        PAb_ = 0.01
      Else
        PAb_ = 1
      End If
      Return PAb_
    End Function

    Public Function PAc(p As SRProtection) As Double Implements IRiskCalculator.PAc
      Dim Pac_ As Double
      If p.EffectiveSoilEquipotentialization = True Then
        Pac_ = 0.01
      Else
        Pac_ = 1
      End If
      Return Pac_
    End Function

    Public Function PAd(p As SRProtection) As Double Implements IRiskCalculator.PAd
      Dim PAd_ As Double
      If p.WarningNotices = True Then
        PAd_ = 0.1
      Else
        PAd_ = 1
      End If
      Return PAd_
    End Function

    Public Function PAe(p As SRProtection) As Double Implements IRiskCalculator.PAe
      Dim PAe_ As Double
      ' Physical restrictions force the factor to 0, which zeroes PA and with it every A component
      ' for the zone, whatever the other settings are.
      If p.PhysicalRestrictions = True Then
        PAe_ = 0
      Else
        PAe_ = 1
      End If
      Return PAe_
    End Function


#End Region

    Public Function RBR1(z As SRZone) As Double Implements IRiskCalculator.RBR1
      Dim rbr1_ As Double
      ' B applies only to inside zones; the probability PB is one value for the whole case rather
      ' than per zone.
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        rbr1_ = ND(z.SRCase.PrimaryStructure) * z.SRCase.PB * LBR1(z)
      Else
        rbr1_ = 0
      End If
      Return rbr1_
    End Function
    Public Function LBR1(z As SRZone) As Double Implements IRiskCalculator.LBR1
      ' Unlike LBR2 and LBR3, this R1 loss includes the hZ1 factor.
      Return z.rp * z.hZ1 * z.rf * z.Lf1
    End Function

#Region "RU"
    Public Function R1RU(l As SRLine) As Double Implements IRiskCalculator.R1RU
      ' Sums over the zones of the line's own case, not of a case passed in.
      Return Aggregate z In l.SRCase.Zones Into Sum(RUR1(z, l))
    End Function

    Public Function R1RV(l As SRLine) As Double Implements IRiskCalculator.R1RV
      Return Aggregate z In l.SRCase.Zones Into Sum(RVR1(z, l))
    End Function
    Public Function R1RW(l As SRLine) As Double Implements IRiskCalculator.R1RW
      Return Aggregate z In l.SRCase.Zones Into Sum(RWR1(z, l))
    End Function
    Public Function R1RZ(l As SRLine) As Double Implements IRiskCalculator.R1RZ
      Return Aggregate z In l.SRCase.Zones Into Sum(RZR1(z, l))
    End Function
    Public Function RCR1(z As SRZone) As Double Implements IRiskCalculator.RCR1
      Dim rcr1_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' PC is evaluated over all lines of the case each time, once per inside zone.
        rcr1_ = ND(z.SRCase.PrimaryStructure) * PC(z.SRCase) * LCR1(z)
      Else
        rcr1_ = 0
      End If
      Return rcr1_
    End Function
    Public Function RMR1(z As SRZone) As Double Implements IRiskCalculator.RMR1
      Dim rmr1_ As Double
      ' Uses NM of the primary structure and the zone's combined PM across all lines.
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        rmr1_ = NM(z.SRCase.PrimaryStructure) * PM(z) * LMR1(z)
      Else
        rmr1_ = 0
      End If
      Return rmr1_
    End Function
    Public Function RUR1(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RUR1
      Dim rur1_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' The event count for a line is its own strikes NL plus NDa for the structure at its
        ' remote end; the same sum is used by the V and W components of R1 to R4.
        rur1_ = (NL(l) + NDa(l)) * PU(l) * LUR1(z)
      Else
        rur1_ = 0
      End If
      Return rur1_
    End Function
    Public Function LUR1(z As SRZone) As Double Implements IRiskCalculator.LUR1
      Return z.rt * z.Lt1
    End Function

    Public Function NDa(l As SRLine) As Double Implements IRiskCalculator.NDa
      Dim NDa_ As Double
      ' Any exception while reading or evaluating the remote structure gives 0 rather than
      ' propagating, so a faulty remote link silently removes its contribution.
      Try
        If Not (IsNothing(l.ConnectedRemoteStructure)) Then
          NDa_ = NDa(l.ConnectedRemoteStructure)
        Else
          Return 0
        End If

      Catch ex As Exception
        Return 0
      End Try
      Return NDa_
    End Function
    Public Function NL(l As SRLine) As Double Implements IRiskCalculator.NL
      ' Sums over sections; a line with no sections gives 0.
      Return Aggregate ls In l.LineSections Into Sum(NL(ls))
    End Function

    Public Function PU(l As SRLine) As Double Implements IRiskCalculator.PU
      Dim PU_ As Double
      ' Takes the smaller of PSPDe and PLD; on a tie PLD is returned, which is the same value.
      ' l.PLD is read directly, so overriding PLD does not change this.
      If l.PSPDe < l.PLD Then
        PU_ = l.PSPDe
      Else
        PU_ = l.PLD
      End If
      Return PU_
    End Function

    Public Function NL(ls As SRLineSection) As Double Implements IRiskCalculator.NL
      ' Cdc comes from the parent line and Ct from the section; Ng is read through the line's
      ' case.
      Return Ng(ls.SRLine.SRCase) * Al(ls) * ls.SRLine.Cdc * ls.Ct * 10 ^ -6
    End Function

    ''' <summary>
    ''' Any service type other than overhead or buried leaves Al_ at its default of 0.
    ''' </summary>
    Public Function Al(ls As SRLineSection) As Double Implements IRiskCalculator.Al
      Dim Al_ As Double
      Select Case ls.TypeOfServiceToTheStructure
        Case ServiceType.OverheadService
          ' Subtracts three times the summed Ha and Hb from the length before scaling. Example:
          ' length 1000, Ha 10, Hb 5, height 6 gives (1000-45)*36 = 34380.
          Al_ = (ls.LengthOfLine - 3 * (ls.SRLine.Ha + ls.SRLine.Hb)) * (6 * ls.HeightOfLine)
        Case ServiceType.BuriedService
          Al_ = Math.Sqrt(ls.SRLine.SRCase.Rho) * (ls.LengthOfLine - 3 * (ls.SRLine.Ha + ls.SRLine.Hb))
      End Select
      ' Short lines whose length does not exceed 3*(Ha+Hb) would go negative; they are clamped to
      ' 0 so NL cannot be negative.
      If Al_ < 0 Then
        Al_ = 0
      End If
      Return Al_
    End Function


    Public Function NDa(s As SRStructure) As Double Implements IRiskCalculator.NDa
      Dim NDa_ As Double
      ' The primary structure gives 0, so a line whose remote end is the primary structure adds no
      ' NDa.
      If s.IsPrimary = True Then
        Return 0
      Else
        If IsNothing(s.SRCase) Then
          Return 0
        End If
        ' Unlike ND, this uses the structure's own Cd and the structure's own case.
        NDa_ = Ng(s.SRCase) * Ad(s) * s.Cd * 10 ^ -6
      End If
      Return NDa_
    End Function

    Public Function LMR1(z As SRZone) As Double Implements IRiskCalculator.LMR1
      Return z.Lo1
    End Function
#End Region

#Region "RM"


    Public Function NM(s As SRStructure) As Double Implements IRiskCalculator.NM
      Dim NM_ As Double
      If IsNothing(s.SRCase) Then
        Return 0
      End If
      ' The difference Am - Ad*Cd is not clamped, so NM is negative when Ad*Cd exceeds Am. It
      ' returns 0 when the structure has no case.
      NM_ = Ng(s.SRCase) * (Am(s) - Ad(s) * s.Cd) * 10 ^ -6
      Return NM_
    End Function
#End Region

#Region "PM"
    Public Function PM(z As SRZone) As Double Implements IRiskCalculator.PM
      Dim pm_ As Double
      Dim seed As Double = 1
      ' Combines the lines as 1 minus the product of (1 - PM per line). Example: lines at 0.1 and
      ' 0.2 give 1 - 0.9*0.8 = 0.28. With no lines the seed 1 stays and the result is 0.
      Dim ProductOfPMs As Double = z.SRCase.Lines.Aggregate(seed, Function(a, line) a * (1 - PM(z, line)))
      pm_ = 1 - ProductOfPMs
      Return pm_
    End Function

    Public Function PM(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.PM
      Dim Pm_ As Double
      ' Caps the KMS-based value at the line's PSPDc; PMS is evaluated again in the else branch,
      ' so KMS is computed up to three times per call.
      If l.PSPDc < PMS(z, l) Then
        Pm_ = l.PSPDc
      Else
        Pm_ = PMS(z, l)
      End If

      Return Pm_
    End Function

#Region "PMS"
    Public Function KMS(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.KMS
      ' KS1 comes from the case, KS2 from the zone, KS3 from the line and KS4 is derived from the
      ' line's UW.
      Return z.SRCase.KS1 * z.KS2 * l.KS3 * KS4(l)
    End Function
    Public Function PMS(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.PMS
      Dim PMS_ As Double
      Dim KMS_ As Double = KMS(z, l)
      ' The bands are tested from the top down and each is (lower, upper], with a linear formula
      ' inside each band. Example: KMS 0.2 gives 0.4*0.2 + 0.84 = 0.92, and KMS 0.1 gives 5*0.1 +
      ' 0.15 = 0.65.
      If KMS_ > 0.15 Then
        PMS_ = 0.4 * KMS(z, l) + 0.84
      ElseIf KMS_ > 0.07 OrElse KMS_ = 0.15 Then
        PMS_ = 5 * KMS(z, l) + 0.15
      ElseIf KMS_ > 0.035 OrElse KMS_ = 0.07 Then
        PMS_ = 11.429 * KMS(z, l) - 0.3
      ElseIf KMS_ > 0.021 OrElse KMS_ = 0.035 Then
        PMS_ = 6.4286 * KMS(z, l) - 0.125
      ElseIf KMS_ > 0.016 OrElse KMS_ = 0.021 Then
        PMS_ = KMS(z, l) - 0.011
      ElseIf KMS_ > 0.015 OrElse KMS_ = 0.016 Then
        PMS_ = 2 * KMS(z, l) - 0.027
      ElseIf KMS_ > 0.014 OrElse KMS_ = 0.015 Then
        PMS_ = 2 * KMS(z, l) - 0.027
      ElseIf KMS_ > 0.013 OrElse KMS_ = 0.014 Then
        PMS_ = 0.9 * KMS(z, l) - 0.0116
      Else
        PMS_ = 0.0001
      End If
      Return PMS_
    End Function

    ''' <summary>
    ''' Uses the same band boundaries as PMS but returns one constant per band instead of
    ''' interpolating; PMS is the version wired to the interface.
    ''' </summary>
    Private Function PMS1(z As SRZone, l As SRLine) As Double
      Dim PMS_ As Double
      Dim KMS_ As Double = KMS(z, l)
      If KMS_ > 0.15 Then
        PMS_ = 1
      ElseIf KMS_ > 0.07 OrElse KMS_ = 0.15 Then
        PMS_ = 0.9
      ElseIf KMS_ > 0.035 OrElse KMS_ = 0.07 Then
        PMS_ = 0.5
      ElseIf KMS_ > 0.021 OrElse KMS_ = 0.035 Then
        PMS_ = 0.1
      ElseIf KMS_ > 0.016 OrElse KMS_ = 0.021 Then
        PMS_ = 0.01
      ElseIf KMS_ > 0.015 OrElse KMS_ = 0.016 Then
        PMS_ = 0.005
      ElseIf KMS_ > 0.014 OrElse KMS_ = 0.015 Then
        PMS_ = 0.003
      ElseIf KMS_ > 0.013 OrElse KMS_ = 0.014 Then
        PMS_ = 0.001
      Else
        PMS_ = 0.0001
      End If
      Return PMS_
    End Function

    Public Function KS4(l As SRLine) As Double Implements IRiskCalculator.KS4
      ' A UW of zero gives positive infinity with floating-point division rather than an
      ' exception, which places a positive KMS in the top PMS band.
      Return 1.5 / l.UW
    End Function
    ''' <summary>
    ''' The collection area depends only on the footprint. L and T shapes are treated as rectangles
    ''' from Dimension1 and Dimension2, and user-defined shapes read Dimension3 instead of
    ''' Dimension1.
    ''' </summary>
    Public Function Am(s As SRStructure) As Double Implements IRiskCalculator.Am
      Dim Am_ As Double
      Select Case s.Shape
        Case StructureShape.rctangular, StructureShape.LShape, StructureShape.TShape
          ' Example with Dimension1 40 and Dimension2 20: 800 + 20000 + 10000 + 62500π ≈ 30800 +
          ' 196349.5 = 227149.5.
          Am_ = s.Dimension1 * s.Dimension2 + 500 * s.Dimension1 + 500 * s.Dimension2 + 62500 * Math.PI
        Case StructureShape.circular
          Am_ = Math.PI * (s.Dimension1 / 2 + 250) ^ 2
        Case StructureShape.userDefined
          Am_ = s.Dimension3
        Case Else
          Am_ = 0
      End Select
      Return Am_
    End Function

#End Region


#End Region

    Public Function LCR1(z As SRZone) As Double Implements IRiskCalculator.LCR1
      Return z.Lo1
    End Function

    Public Function PC(c As SRCase) As Double Implements IRiskCalculator.PC
      Dim pc_ As Double
      Dim seed As Double = 1
      ' Same combination rule as PM(z): 1 minus the product of (1 - PSPDc) over all lines, and 0
      ' when the case has no lines.
      Dim ProductOfPCs As Double = c.Lines.Aggregate(seed, Function(a, line) a * (1 - PC(line)))
      pc_ = 1 - ProductOfPCs
      Return pc_
    End Function


    Public Function PC(l As SRLine) As Double Implements IRiskCalculator.PC
      ' Returns the line's PSPDc unchanged, with no cap by PLD or PLI.
      Return l.PSPDc
    End Function


    Public Function RVR1(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RVR1
      Dim RVR1_ As Double
      ' PV is Overridable, so a subclass that replaces it changes every V component in R1 to R4
      ' but none of the U components, which call PU.
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RVR1_ = (NL(l) + NDa(l)) * PV(l) * LVR1(z)
      Else
        RVR1_ = 0
      End If
      Return RVR1_
    End Function
    Public Function RWR1(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RWR1
      Dim RWR1_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RWR1_ = (NL(l) + NDa(l)) * PW(l) * LWR1(z)
      Else
        RWR1_ = 0
      End If
      Return RWR1_
    End Function
    Public Function RZR1(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RZR1
      Dim RZR1_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' NI covers strikes near the line and NL strikes to it. When NL exceeds NI the product is
        ' negative and is replaced by 0 below, so Z never reduces the total.
        Dim RZ_ As Double = (NI(l) - NL(l)) * PZ(l) * LZR1(z)
        If RZ_ < 0 Then
          RZR1_ = 0
        Else
          RZR1_ = RZ_
        End If

      Else
        RZR1_ = 0
      End If
      Return RZR1_
    End Function

    Public Function NI(l As SRLine) As Double Implements IRiskCalculator.NI
      ' Sums the section values; a line with no sections gives 0.
      Return Aggregate ls In l.LineSections Into Sum(NI(ls))
    End Function
    ''' <summary>
    ''' Same minimum of PSPDe and PLD as PU, but Overridable.
    ''' </summary>
    Public Overridable Function PV(l As SRLine) As Double Implements IRiskCalculator.PV
      Dim PV_ As Double
      If l.PSPDe < l.PLD Then
        PV_ = l.PSPDe
      Else
        PV_ = l.PLD
      End If
      Return PV_
    End Function
    Public Function PW(l As SRLine) As Double Implements IRiskCalculator.PW
      Dim PW_ As Double
      ' Uses PSPDc rather than PSPDe, still capped by PLD.
      If l.PSPDc < l.PLD Then
        PW_ = l.PSPDc
      Else
        PW_ = l.PLD
      End If
      Return PW_
    End Function

    Public Function PZ(l As SRLine) As Double Implements IRiskCalculator.PZ
      Dim PZ_ As Double
      ' Caps PSPDc by PLI rather than PLD, which is the only place PLI enters the totals.
      If l.PSPDc < l.PLI Then
        PZ_ = l.PSPDc
      Else
        PZ_ = l.PLI
      End If
      Return PZ_
    End Function

    Public Function NI(ls As SRLineSection) As Double Implements IRiskCalculator.NI
      ' Unlike NL, this reads Rho-dependent Ai and CE through ls.SRCase directly rather than
      ' through the parent line.
      Return Ng(ls.SRCase) * Ai(ls) * ls.SRCase.CE * ls.Ct * 10 ^ -6
    End Function

    Public Function LVR1(z As SRZone) As Double Implements IRiskCalculator.LVR1
      ' The V loss reuses the B loss, so any change to LBR1 also changes RV.
      Return LBR1(z)
    End Function

    Public Function LWR1(z As SRZone) As Double Implements IRiskCalculator.LWR1
      Return z.Lo1
    End Function
    Public Function LZR1(z As SRZone) As Double Implements IRiskCalculator.LZR1
      Return z.Lo1
    End Function

#End Region

#Region "R2"

    ''' <summary>
    ''' Like R1 but without the A and U components.
    ''' </summary>
    Public Function R2(c As SRCase) As Double Implements IRiskCalculator.R2
      Return R2Direct(c) + R2Indirect(c)
    End Function


    Public Function R2Direct(c As SRCase) As Double Implements IRiskCalculator.R2Direct
      Return R2RB(c) + R2RC(c)
    End Function


    Public Function R2Indirect(c As SRCase) As Double Implements IRiskCalculator.R2Indirect
      Return R2RM(c) + R2RV(c) + R2RW(c) + R2RZ(c)
    End Function


    Public Function R2RB(c As SRCase) As Double Implements IRiskCalculator.R2RB
      ' Location filtering is done inside RBR2; here every zone is passed in.
      Return Aggregate z In c.Zones Into Sum(RBR2(z))
    End Function


    Public Function R2RC(c As SRCase) As Double Implements IRiskCalculator.R2RC
      Return Aggregate z In c.Zones Into Sum(RCR2(z))
    End Function


    Public Function R2RM(c As SRCase) As Double Implements IRiskCalculator.R2RM
      Return Aggregate z In c.Zones Into Sum(RMR2(z))
    End Function


    Public Function R2RV(c As SRCase) As Double Implements IRiskCalculator.R2RV
      Return Aggregate l In c.Lines Into Sum(R2RV(l))
    End Function


    Public Function R2RW(c As SRCase) As Double Implements IRiskCalculator.R2RW
      Return Aggregate l In c.Lines Into Sum(R2RW(l))
    End Function


    Public Function R2RZ(c As SRCase) As Double Implements IRiskCalculator.R2RZ
      Return Aggregate l In c.Lines Into Sum(R2RZ(l))
    End Function


#Region "Intermediate Loss Variables 2"
    ''' <summary>
    ''' Same structure as RBR1, differing only in the loss factor LBR2.
    ''' </summary>
    Public Function RBR2(z As SRZone) As Double Implements IRiskCalculator.RBR2
      Dim RBR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RBR2_ = ND(z.SRCase.PrimaryStructure) * z.SRCase.PB * LBR2(z)
      Else
        RBR2_ = 0
      End If
      Return RBR2_
    End Function

    Public Function RCR2(z As SRZone) As Double Implements IRiskCalculator.RCR2
      Dim RCR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RCR2_ = ND(z.SRCase.PrimaryStructure) * PC(z.SRCase) * LCR2(z)
      Else
        RCR2_ = 0
      End If
      Return RCR2_
    End Function

    Public Function LBR2(z As SRZone) As Double Implements IRiskCalculator.LBR2
      ' Unlike LBR1, this has no hZ factor.
      Return z.rp * z.rf * z.Lf2
    End Function

    Public Function LCR2(z As SRZone) As Double Implements IRiskCalculator.LCR2
      Return z.Lo2
    End Function
    Public Function LMR2(z As SRZone) As Double Implements IRiskCalculator.LMR2
      Return z.Lo2
    End Function

    Public Function LVR2(z As SRZone) As Double Implements IRiskCalculator.LVR2
      Return LBR2(z)
    End Function

    Public Function LWR2(z As SRZone) As Double Implements IRiskCalculator.LWR2
      Return z.Lo2
    End Function

    Public Function LZR2(z As SRZone) As Double Implements IRiskCalculator.LZR2
      Return z.Lo2
    End Function

#End Region

    Public Function R2RV(l As SRLine) As Double Implements IRiskCalculator.R2RV
      Return Aggregate z In l.SRCase.Zones Into Sum(RVR2(z, l))
    End Function

    Public Function R2RW(l As SRLine) As Double Implements IRiskCalculator.R2RW
      Return Aggregate z In l.SRCase.Zones Into Sum(RWR2(z, l))
    End Function


    Public Function R2RZ(l As SRLine) As Double Implements IRiskCalculator.R2RZ
      Return Aggregate z In l.SRCase.Zones Into Sum(RZR2(z, l))
    End Function


    Public Function RMR2(z As SRZone) As Double Implements IRiskCalculator.RMR2
      Dim RMR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' Same event count and probability as RMR1; only the loss Lo2 differs.
        RMR2_ = NM(z.SRCase.PrimaryStructure) * PM(z) * LMR2(z)
      Else
        RMR2_ = 0
      End If
      Return RMR2_
    End Function

    Public Function RVR2(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RVR2
      Dim RVR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RVR2_ = (NL(l) + NDa(l)) * PV(l) * LVR2(z)
      Else
        RVR2_ = 0
      End If
      Return RVR2_
    End Function

    Public Function RWR2(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RWR2
      Dim RWR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RWR2_ = (NL(l) + NDa(l)) * PW(l) * LWR2(z)
      Else
        RWR2_ = 0
      End If
      Return RWR2_
    End Function

    Public Function RZR2(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RZR2
      Dim RZR2_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' Clamped to 0 like RZR1 whenever NL exceeds NI for the line.
        Dim RZ_ As Double = (NI(l) - NL(l)) * PZ(l) * LZR2(z)
        If RZ_ < 0 Then
          RZR2_ = 0
        Else
          RZR2_ = RZ_
        End If

      Else
        RZR2_ = 0
      End If
      Return RZR2_
    End Function

#End Region

#Region "R3"

    Public Function LBR3(z As SRZone) As Double Implements IRiskCalculator.LBR3
      ' No hZ factor, matching LBR2.
      Return z.rp * z.rf * z.Lf3
    End Function

    Public Function LVR3(z As SRZone) As Double Implements IRiskCalculator.LVR3
      Return LBR3(z)
    End Function

    Public Function R3(c As SRCase) As Double Implements IRiskCalculator.R3
      ' R3 consists of only the B component directly and the V component indirectly.
      Return R3Direct(c) + R3Indirect(c)
    End Function


    Public Function R3Direct(c As SRCase) As Double Implements IRiskCalculator.R3Direct
      Return R3RB(c)
    End Function

    Public Function R3Indirect(c As SRCase) As Double Implements IRiskCalculator.R3Indirect
      Return R3RV(c)
    End Function


    Public Function R3RB(c As SRCase) As Double Implements IRiskCalculator.R3RB
      Return Aggregate z In c.Zones Into Sum(RBR3(z))
    End Function


    Public Function R3RV(c As SRCase) As Double Implements IRiskCalculator.R3RV
      Return Aggregate l In c.Lines Into Sum(R3RV(l))
    End Function

    Public Function R3RV(l As SRLine) As Double Implements IRiskCalculator.R3RV
      Return Aggregate z In l.SRCase.Zones Into Sum(RVR3(z, l))
    End Function

    Public Function RBR3(z As SRZone) As Double Implements IRiskCalculator.RBR3
      Dim RBR3_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RBR3_ = ND(z.SRCase.PrimaryStructure) * z.SRCase.PB * LBR3(z)
      Else
        RBR3_ = 0
      End If
      Return RBR3_
    End Function

    Public Function RVR3(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RVR3
      Dim RVR3_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RVR3_ = (NL(l) + NDa(l)) * PV(l) * LVR3(z)
      Else
        RVR3_ = 0
      End If
      Return RVR3_
    End Function

#End Region

#Region "R4"
    Public Function LAR4(z As SRZone) As Double Implements IRiskCalculator.LAR4
      ' Same shape as LAR1 but with Lt4.
      Return z.rt * z.Lt4
    End Function

    Public Function LBR4(z As SRZone) As Double Implements IRiskCalculator.LBR4
      ' Includes hZ4, as LBR1 includes hZ1. LVR4 repeats this formula instead of calling LBR4, so
      ' the two must be edited together.
      Return z.rp * z.rf * z.Lf4 * z.hZ4
    End Function

    Public Function LCR4(z As SRZone) As Double Implements IRiskCalculator.LCR4
      Return z.Lo4
    End Function
    Public Function LMR4(z As SRZone) As Double Implements IRiskCalculator.LMR4
      Return z.Lo4
    End Function

    Public Function LUR4(z As SRZone) As Double Implements IRiskCalculator.LUR4
      Return z.rt * z.Lt4
    End Function

    Public Function LVR4(z As SRZone) As Double Implements IRiskCalculator.LVR4
      Return z.rp * z.rf * z.Lf4 * z.hZ4
    End Function

    Public Function LWR4(z As SRZone) As Double Implements IRiskCalculator.LWR4
      Return z.Lo4
    End Function

    Public Function LZR4(z As SRZone) As Double Implements IRiskCalculator.LZR4
      Return z.Lo4
    End Function

    Public Function R4(c As SRCase) As Double Implements IRiskCalculator.R4
      ' R4 uses the same eight components as R1, with the R4 loss factors.
      Return R4Direct(c) + R4Indirect(c)
    End Function

    Public Function R4Direct(c As SRCase) As Double Implements IRiskCalculator.R4Direct
      Return R4RA(c) + R4RB(c) + R4RC(c)
    End Function

    Public Function R4Indirect(c As SRCase) As Double Implements IRiskCalculator.R4Indirect
      Return R4RM(c) + R4RU(c) + R4RV(c) + R4RW(c) + R4RZ(c)
    End Function

    Public Function R4RA(c As SRCase) As Double Implements IRiskCalculator.R4RA
      Return Aggregate z In c.Zones Into Sum(RAR4(z))
    End Function

    Public Function R4RB(c As SRCase) As Double Implements IRiskCalculator.R4RB
      Return Aggregate z In c.Zones Into Sum(RBR4(z))
    End Function

    Public Function R4RC(c As SRCase) As Double Implements IRiskCalculator.R4RC
      Return Aggregate z In c.Zones Into Sum(RCR4(z))
    End Function

    Public Function R4RM(c As SRCase) As Double Implements IRiskCalculator.R4RM
      Return Aggregate z In c.Zones Into Sum(RMR4(z))
    End Function

    Public Function R4RU(c As SRCase) As Double Implements IRiskCalculator.R4RU
      Return Aggregate l In c.Lines Into Sum(R4RU(l))
    End Function

    Public Function R4RU(l As SRLine) As Double Implements IRiskCalculator.R4RU
      Return Aggregate z In l.SRCase.Zones Into Sum(RUR4(z, l))
    End Function

    Public Function R4RV(c As SRCase) As Double Implements IRiskCalculator.R4RV
      Return Aggregate l In c.Lines Into Sum(R4RV(l))
    End Function


    Public Function R4RV(l As SRLine) As Double Implements IRiskCalculator.R4RV
      Return Aggregate z In l.SRCase.Zones Into Sum(RVR4(z, l))
    End Function

    Public Function R4RW(c As SRCase) As Double Implements IRiskCalculator.R4RW
      Return Aggregate l In c.Lines Into Sum(R4RW(l))
    End Function


    Public Function R4RW(l As SRLine) As Double Implements IRiskCalculator.R4RW
      Return Aggregate z In l.SRCase.Zones Into Sum(RWR4(z, l))
    End Function


    Public Function R4RZ(c As SRCase) As Double Implements IRiskCalculator.R4RZ
      Return Aggregate l In c.Lines Into Sum(R4RZ(l))
    End Function

    Public Function R4RZ(l As SRLine) As Double Implements IRiskCalculator.R4RZ
      Return Aggregate z In l.SRCase.Zones Into Sum(RZR4(z, l))
    End Function

#End Region


    Public Function RAR4(z As SRZone) As Double Implements IRiskCalculator.RAR4
      Dim RAR4_ As Double
      ' Only outside zones carry A; the event count is still ND of the primary structure.
      If z.ZoneLocation = ZoneLocations.OutsideStructure Then
        RAR4_ = ND(z.SRCase.PrimaryStructure) * PA(z) * LAR4(z)
      Else
        RAR4_ = 0
      End If
      Return RAR4_
    End Function

    Public Function RBR4(z As SRZone) As Double Implements IRiskCalculator.RBR4
      Dim RBR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RBR4_ = ND(z.SRCase.PrimaryStructure) * z.SRCase.PB * LBR4(z)
      Else
        RBR4_ = 0
      End If
      Return RBR4_
    End Function

    Public Function RCR4(z As SRZone) As Double Implements IRiskCalculator.RCR4
      Dim RCR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RCR4_ = ND(z.SRCase.PrimaryStructure) * PC(z.SRCase) * LCR4(z)
      Else
        RCR4_ = 0
      End If
      Return RCR4_
    End Function

    Public Function RMR4(z As SRZone) As Double Implements IRiskCalculator.RMR4
      Dim RMR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RMR4_ = NM(z.SRCase.PrimaryStructure) * PM(z) * LMR4(z)
      Else
        RMR4_ = 0
      End If
      Return RMR4_
    End Function

    Public Function RUR4(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RUR4
      Dim RUR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RUR4_ = (NL(l) + NDa(l)) * PU(l) * LUR4(z)
      Else
        RUR4_ = 0
      End If
      Return RUR4_
    End Function

    Public Function RVR4(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RVR4
      Dim RVR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RVR4_ = (NL(l) + NDa(l)) * PV(l) * LVR4(z)
      Else
        RVR4_ = 0
      End If
      Return RVR4_
    End Function

    Public Function RWR4(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RWR4
      Dim RWR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        RWR4_ = (NL(l) + NDa(l)) * PW(l) * LWR4(z)
      Else
        RWR4_ = 0
      End If
      Return RWR4_
    End Function

    Public Function RZR4(z As SRZone, l As SRLine) As Double Implements IRiskCalculator.RZR4
      Dim RZR4_ As Double
      If z.ZoneLocation = ZoneLocations.InsideStructure Then
        ' Clamped to 0 like the R1 and R2 Z components.
        Dim RZ_ As Double = (NI(l) - NL(l)) * PZ(l) * LZR4(z)
        If RZ_ < 0 Then
          RZR4_ = 0
        Else
          RZR4_ = RZ_
        End If

      Else
        RZR4_ = 0
      End If
      Return RZR4_
    End Function

    Public Overridable Function PEB(l As SRLine) As Double Implements IRiskCalculator.PEB
      ' Throws NotSupportedException in this class, so any caller of PEB needs a subclass that
      ' overrides it.
      Throw New NotSupportedException()

    End Function

    Public Overridable Function PSPD(l As SRLine) As Double Implements IRiskCalculator.PSPD
      ' Throws NotSupportedException here; the U, V, W, Z and C components read PSPDe and PSPDc
      ' from the line instead.
      Throw New NotSupportedException()
    End Function

    Public Overridable Function PLD(l As SRLine) As Double Implements IRiskCalculator.PLD
      ' Returns the line's stored PLD; PU, PV and PW read l.PLD directly, so overriding this does
      ' not affect them.
      Return l.PLD
    End Function

    Public Overridable Function CLD(l As SRLine) As Double Implements IRiskCalculator.Cld
      ' Returns the line's stored Cld with no adjustment.
      Return l.Cld
    End Function
#End Region

  End Class
End Namespace
