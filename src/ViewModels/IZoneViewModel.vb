' One zone: settable presence data, loss factors grouped by risk, and protection costs, with
' read-only flags the view can query. Nearly every loss factor is a triple of a read-only SRTable,
' a settable SRTableRow chosen from it and a settable Double, grouped into the regions below. The
' ConsiderR flags are read-only here, so the risks in play cannot be switched through a zone. The
' underlying SRZone model is exposed read-only.
Imports StrikeRisk.BusinessObjects.Models
Namespace ViewModels
    Public Interface IZoneViewModel
        '--Base Properties--
#Region "Base Properties"
        Property IsSelected As Boolean
        Property Identification As String
        ''' <summary>
        ''' MeshWidth and SelectedIndex are plain settable Integers; MeshWidth is matched by
        ''' MeshWidthApplyCommand and MeshWidthEnabled further down.
        ''' </summary>
        Property MeshWidth As Integer
        Property SelectedIndex As Integer
        ReadOnly Property SRZone As SRZone
#End Region
        '--Base Properties--

        ' Presence Factor
#Region "Presence Factor - Factors"
        ''' <summary>
        ''' All presence inputs are Integers, so a fractional number of hours, days or weeks cannot
        ''' be held.
        ''' </summary>
        Property NumberOfPersonsInZone As Integer
        Property HoursPresentPerYear As Integer
        Property HoursPresentPerDay As Integer
        Property DaysPresentPerWeek As Integer
        Property WeeksPresentPerYear As Integer
#End Region
        ReadOnly Property Standard As Integer
        ''' <summary>
        ''' Both costs are settable Doubles, while FireProtectionSystemEnabled and ShieldEnabled
        ''' below are flags the view can only read.
        ''' </summary>
        Property CostOfFireProtection As Double
        Property CostOfShieldProtection As Double
        ReadOnly Property ConsiderR1 As Boolean

#Region "Presence Factor - Calculated Factors"
        ''' <summary>
        ''' nt is a settable Double, unlike the Integer presence inputs above it.
        ''' </summary>
        Property nt As Double
#End Region

        ' L1 due to Overvoltage Factors
#Region "RISK 1 - L1 due to Overvoltage Factors"
        ''' <summary>
        ''' Each region follows the same triple: the table offers the rows, SelectedItem holds the
        ''' chosen SRTableRow, and the Double can be set on its own.
        ''' </summary>
        ReadOnly Property L1DueToOvervoltageTable As SRTable
        Property L1DueToOvervoltageSelectedItem As SRTableRow
        Property Lo1 As Double
#End Region

        ' L1 due to a Fire or Physical Damage Factors
#Region "RISK 1 - L1 due to a Fire or Physical Damage Factors"
        ReadOnly Property L1DueToFireOrPhysicalDamageTable As SRTable
        Property L1DueToFireOrPhysicalDamageSelectedItem As SRTableRow
        Property Lf1 As Double
#End Region

        ' L1 due to a Special Hazard Factors
#Region "RISK 1 - L1 due to a Special Hazard Factors"
        ReadOnly Property L1DueToSpecialHazardTable As SRTable
        Property L1DueToSpecialHazardSelectedItem As SRTableRow
        Property hZ1 As Double
#End Region

        ' L1 due to a Step and Touch Voltage Factors
#Region "RISK 1 - L1 due to a Step and Touch Voltage Factors"
        ReadOnly Property L1DueToStepAndTouchVoltageTable As SRTable
        Property L1DueToStepAndTouchVoltageSelectedItem As SRTableRow
        Property Lt1 As Double
#End Region


        ' L2 due to Overvoltage Factors
#Region "RISK 2 - L2 due to Overvoltage Factors"
        ReadOnly Property ConsiderR2 As Boolean
        ''' <summary>
        ''' Both user counts are settable Integers, so each zone holds the structure-wide total as
        ''' well as its own count.
        ''' </summary>
        Property NumberOfUsersServedByZone As Integer
        Property TotalNumberOfUsersServedByStructure As Integer

        ReadOnly Property L2DueToOvervoltageTable As SRTable
        Property L2DueToOvervoltageSelectedItem As SRTableRow
        Property Lo2 As Double
#End Region

        ' L2 due to a Fire or Physical Damage Factors
#Region "RISK 2 - L2 due to a Fire or Physical Damage Factors"
        ReadOnly Property L2DueToFireOrPhysicalDamageTable As SRTable
        Property L2DueToFireOrPhysicalDamageSelectedItem As SRTableRow
        Property Lf2 As Double
#End Region

#Region "RISK 3 - Common Factors"
        ReadOnly Property ConsiderR3 As Boolean
        ''' <summary>
        ''' HeritageCost and TotalHeritageCost are both settable Doubles held on each zone.
        ''' </summary>
        Property HeritageCost As Double
        Property TotalHeritageCost As Double
#End Region


        ' L3 due to a Fire or Physical Damage Factors
#Region "RISK 3 - L3 due to a Fire or Physical Damage Factors"
        ReadOnly Property L3DueToFireOrPhysicalDamageTable As SRTable
        Property L3DueToFireOrPhysicalDamageSelectedItem As SRTableRow
        Property Lf3 As Double
#End Region
        ''' <summary>
        ''' Of the five cost values only costCt is read-only, so it cannot be assigned through this
        ''' interface.
        ''' </summary>
        Property costCa As Double
        Property costCb As Double
        Property costCc As Double
        Property costCs As Double
        ReadOnly Property costCt As Double


        ' L4 due to a Special Hazard Factors
#Region "RISK 4 - L4 due to a Special Hazard Factors"
        ''' <summary>
        ''' The Risk 4 regions repeat the triple pattern for special hazard, step and touch voltage,
        ''' fire or physical damage and overvoltage, in that order.
        ''' </summary>
        ReadOnly Property ConsiderR4 As Boolean
        ReadOnly Property L4DueToSpecialHazardTable As SRTable
        Property L4DueToSpecialHazardSelectedItem As SRTableRow
        Property hZ4 As Double
#End Region

        ' L4 due to a Step and Touch Voltage Factors
#Region "RISK 4 - L4 due to a Step and Touch Voltage Factors"
        ReadOnly Property L4DueToStepAndTouchVoltageTable As SRTable
        Property L4DueToStepAndTouchVoltageSelectedItem As SRTableRow
        Property Lt4 As Double
#End Region

        ' L4 due to a Fire or Physical Damage Factors
#Region "RISK 4 - L4 due to a Fire or Physical Damage Factors"
        ReadOnly Property L4DueToFireOrPhysicalDamageTable As SRTable
        Property L4DueToFireOrPhysicalDamageSelectedItem As SRTableRow
        Property Lf4 As Double
#End Region


        ' L4 due to Overvoltage Factors
#Region "RISK 4 - L4 due to Overvoltage Factors"
        ReadOnly Property L4DueToOvervoltageTable As SRTable
        Property L4DueToOvervoltageSelectedItem As SRTableRow
        Property Lo4 As Double
#End Region




        ''' <summary>
        ''' Read-only Booleans the view can query but not set.
        ''' </summary>
        ReadOnly Property FireProtectionSystemEnabled As Boolean
        ReadOnly Property MeshWidthEnabled As Boolean
        ''' <summary>
        ''' Both apply commands and ShowCalculator are plain ICommand, not the Prism DelegateCommand
        ''' used by the list-level insert and remove commands.
        ''' </summary>
        ReadOnly Property HoursPresentApplyCommand As Windows.Input.ICommand
        ReadOnly Property MeshWidthApplyCommand As Windows.Input.ICommand
        ReadOnly Property ShieldEnabled As Boolean
        ReadOnly Property Caption As String
        ReadOnly Property ShowCalculator As Windows.Input.ICommand
        ReadOnly Property SingleZone As Boolean
        ReadOnly Property KS2Enabled As Boolean

        'Protection to Shock
        'Risk 4
        Property InsulationOfExposedConductorPTU As Boolean
        Property WarningNoticesPTU As Boolean
        Property PhysicalRestrictionsPTU As Boolean

        ''' <summary>
        ''' ZoneLocation is the only table choice in this interface without a matching Double; the
        ''' next four triples end in ru, rf, rp and KS2, with ruLabel as a read-only caption for ru.
        ''' </summary>
        ReadOnly Property ZoneLocationTable As SRTable
        Property ZoneLocationSelectedItem As SRTableRow
        ReadOnly Property TypeOfSoilOrFloorTable As SRTable
        Property TypeOfSoilOrFloorSelectedItem As SRTableRow
        Property ru As Double
        ReadOnly Property ruLabel As String
        ReadOnly Property RiskOfFireOrPhysicalDamageTable As SRTable
        Property RiskOfFireOrPhysicalDamageSelectedItem As SRTableRow
        Property rf As Double
        ReadOnly Property FireProtectionSystemTable As SRTable
        Property FireProtectionSystemSelectedItem As SRTableRow
        Property rp As Double
        ReadOnly Property ShieldAtZoneBoundaryTable As SRTable
        Property ShieldAtZoneBoundarySelectedItem As SRTableRow
        ''' <summary>
        ''' KS2 is settable while KS2Enabled is read-only.
        ''' </summary>
        Property KS2 As Double
    End Interface
End Namespace
