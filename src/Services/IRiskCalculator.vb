' Contract for the risk calculations: Double-valued functions over SRCase, SRStructure, SRZone,
' SRLine, SRLineSection and SRProtection, plus access to an ISRDataRepository. The functions form
' four numbered families, R1 to R4, and each family has a case-level function, Direct and Indirect
' variants, and per-component functions at case, line and zone level. Many names are overloaded on
' the argument type, so the declared type of the argument picks the overload. Implementations are
' obtained by standard through IRiskCalculatorService.GetCalculator.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Models.RiskComponents
Imports StrikeRisk.DAL
Imports StrikeRisk.Resources.Enums

Namespace Services
Public Interface IRiskCalculator
	ReadOnly Property SRDataRepository As ISRDataRepository
	''' <summary>
	''' Ai is overloaded for a case, a line and a line section.
	''' </summary>
	Function Ai(ByVal c As SRCase) As Double
	Function Ai(ByVal l As SRLine) As Double
	Function Ai(ByVal ls As SRLineSection) As Double
	''' <summary>
	''' Case-level R1 functions: the total, its Direct and Indirect variants, then one R1R function
	''' per component letter A, B, C, M, U, V, W and Z.
	''' </summary>
	Function R1(ByVal c As SRCase) As Double
	Function R1Direct(ByVal c As SRCase) As Double
	Function R1Indirect(ByVal c As SRCase) As Double
	Function R1RA(ByVal c As SRCase) As Double
	Function R1RB(ByVal c As SRCase) As Double
	Function R1RC(ByVal c As SRCase) As Double
	Function R1RM(ByVal c As SRCase) As Double
	Function R1RU(ByVal c As SRCase) As Double
	Function R1RV(ByVal c As SRCase) As Double
	Function R1RW(ByVal c As SRCase) As Double
	Function R1RZ(ByVal c As SRCase) As Double
	''' <summary>
	''' Zone-level functions follow the name patterns R&lt;letter&gt;R1 and L&lt;letter&gt;R1 and
	''' take only an SRZone; the U, V, W and Z forms of R&lt;letter&gt;R1 below also take an SRLine.
	''' </summary>
	Function RAR1(ByVal z As SRZone) As Double
	Function ND(ByVal s As SRStructure) As Double
	Function PA(ByVal z As SRZone) As Double
	Function LAR1(ByVal z As SRZone) As Double
	Function Ng(ByVal c As SRCase) As Double
	Function Ad(ByVal s As SRStructure) As Double
	''' <summary>
	''' Nt is the only function declared As Integer, and every other function returns Double.
	''' </summary>
	Function Nt(ByVal c As SRCase) As Integer
	''' <summary>
	''' PA has the zone form above and this SRProtection form, and PAb to PAe take the same
	''' SRProtection.
	''' </summary>
	Function PA(ByVal p As SRProtection) As Double
	Function PAb(ByVal p As SRProtection) As Double
	Function PAc(ByVal p As SRProtection) As Double
	Function PAd(ByVal p As SRProtection) As Double
	Function PAe(ByVal p As SRProtection) As Double
	Function RBR1(ByVal z As SRZone) As Double
	Function LBR1(ByVal z As SRZone) As Double
	''' <summary>
	''' Line-level overloads of the U, V, W and Z components take a single SRLine instead of a case.
	''' </summary>
	Function R1RU(ByVal l As SRLine) As Double
	Function R1RV(ByVal l As SRLine) As Double
	Function R1RW(ByVal l As SRLine) As Double
	Function R1RZ(ByVal l As SRLine) As Double
	Function RCR1(ByVal z As SRZone) As Double
	Function RMR1(ByVal z As SRZone) As Double
	Function RUR1(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RVR1(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RWR1(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RZR1(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function LUR1(ByVal z As SRZone) As Double
	Function LVR1(ByVal z As SRZone) As Double
	Function LWR1(ByVal z As SRZone) As Double
	Function LZR1(ByVal z As SRZone) As Double
	''' <summary>
	''' NL and NI each have a line and a line section overload, and NDa has a line and a structure
	''' overload.
	''' </summary>
	Function NL(ByVal l As SRLine) As Double
	Function NI(ByVal l As SRLine) As Double
	Function NI(ByVal ls As SRLineSection) As Double
	Function NDa(ByVal l As SRLine) As Double
	Function PU(ByVal l As SRLine) As Double
	Function PV(ByVal l As SRLine) As Double
	Function PW(ByVal l As SRLine) As Double
	Function PZ(ByVal l As SRLine) As Double
	Function NL(ByVal ls As SRLineSection) As Double
	Function Al(ByVal ls As SRLineSection) As Double
	Function NDa(ByVal s As SRStructure) As Double
	Function NM(ByVal s As SRStructure) As Double
	Function LMR1(ByVal z As SRZone) As Double
	Function PM(ByVal z As SRZone) As Double
	''' <summary>
	''' PM has a zone-only form and a zone-and-line form.
	''' </summary>
	Function PM(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function PMS(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function KMS(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function KS4(ByVal l As SRLine) As Double
	Function Am(ByVal s As SRStructure) As Double
	Function PC(ByVal c As SRCase) As Double
	Function PC(ByVal l As SRLine) As Double
	Function LCR1(ByVal z As SRZone) As Double
	''' <summary>
	''' The R2 family has the same layout as R1 but only components B, C, M, V, W and Z, with no A
	''' or U functions.
	''' </summary>
	Function R2(ByVal c As SRCase) As Double
	Function R2Direct(ByVal c As SRCase) As Double
	Function R2Indirect(ByVal c As SRCase) As Double
	Function R2RB(ByVal c As SRCase) As Double
	Function R2RC(ByVal c As SRCase) As Double
	Function R2RM(ByVal c As SRCase) As Double
	Function R2RV(ByVal c As SRCase) As Double
	Function R2RW(ByVal c As SRCase) As Double
	Function R2RZ(ByVal c As SRCase) As Double
	Function RBR2(ByVal z As SRZone) As Double
	Function LBR2(ByVal z As SRZone) As Double
	Function R2RV(ByVal l As SRLine) As Double
	Function R2RW(ByVal l As SRLine) As Double
	Function R2RZ(ByVal l As SRLine) As Double
	Function RCR2(ByVal z As SRZone) As Double
	Function RMR2(ByVal z As SRZone) As Double
	Function RVR2(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RWR2(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RZR2(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function LVR2(ByVal z As SRZone) As Double
	Function LWR2(ByVal z As SRZone) As Double
	Function LZR2(ByVal z As SRZone) As Double
	Function LMR2(ByVal z As SRZone) As Double
	Function LCR2(ByVal z As SRZone) As Double
	''' <summary>
	''' The R3 family has only the B and V components, at case, line and zone level.
	''' </summary>
	Function R3(ByVal c As SRCase) As Double
	Function R3Direct(ByVal c As SRCase) As Double
	Function R3Indirect(ByVal c As SRCase) As Double
	Function R3RB(ByVal c As SRCase) As Double
	Function R3RV(ByVal c As SRCase) As Double
	Function RBR3(ByVal z As SRZone) As Double
	Function LBR3(ByVal z As SRZone) As Double
	Function R3RV(ByVal l As SRLine) As Double
	Function RVR3(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function LVR3(ByVal z As SRZone) As Double
	''' <summary>
	''' The R4 family mirrors R1, with all eight components A, B, C, M, U, V, W and Z.
	''' </summary>
	Function R4(ByVal c As SRCase) As Double
	Function R4Direct(ByVal c As SRCase) As Double
	Function R4Indirect(ByVal c As SRCase) As Double
	Function R4RA(ByVal c As SRCase) As Double
	Function R4RB(ByVal c As SRCase) As Double
	Function R4RC(ByVal c As SRCase) As Double
	Function R4RM(ByVal c As SRCase) As Double
	Function R4RU(ByVal c As SRCase) As Double
	Function R4RV(ByVal c As SRCase) As Double
	Function R4RW(ByVal c As SRCase) As Double
	Function R4RZ(ByVal c As SRCase) As Double
	Function RAR4(ByVal z As SRZone) As Double
	Function LAR4(ByVal z As SRZone) As Double
	Function RBR4(ByVal z As SRZone) As Double
	Function LBR4(ByVal z As SRZone) As Double
	Function R4RU(ByVal l As SRLine) As Double
	Function R4RV(ByVal l As SRLine) As Double
	Function R4RW(ByVal l As SRLine) As Double
	Function R4RZ(ByVal l As SRLine) As Double
	Function RCR4(ByVal z As SRZone) As Double
	Function RMR4(ByVal z As SRZone) As Double
	Function RUR4(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RVR4(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RWR4(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function RZR4(ByVal z As SRZone, ByVal l As SRLine) As Double
	Function LUR4(ByVal z As SRZone) As Double
	Function LVR4(ByVal z As SRZone) As Double
	Function LWR4(ByVal z As SRZone) As Double
	Function LZR4(ByVal z As SRZone) As Double
	Function LMR4(ByVal z As SRZone) As Double
	Function LCR4(ByVal z As SRZone) As Double
	''' <summary>
	''' Four more per-line functions that sit outside the numbered families.
	''' </summary>
	Function PEB(ByVal l As SRLine) As Double
	Function PSPD(ByVal l As SRLine) As Double
	Function PLD(ByVal l As SRLine) As Double
	Function CLD(ByVal l As SRLine) As Double
End Interface
End Namespace
