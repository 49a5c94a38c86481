Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' A zone of a case (inside or outside the structure, ZoneLocation 0 or 1): occupancy, loss
    ''' factors, costs and the protection measures of its persons. Its risk components come from
    ''' the calculator of the project's standard; the per-line ones are read by line index.
    ''' </summary>
    Public Class SRZone
        Inherits ModelBase

        ''' <summary>
        ''' The constructor fills this through the Protection property, so a new zone starts with a
        ''' protection whose SRZone points back to it.
        ''' </summary>
        Private _Protection As SRProtection
        ''' <summary>
        ''' The seven SRLoss objects are created with the zone, so LOSS0 to LOSS6 are not Nothing on
        ''' a new instance. Their setters accept any value, including Nothing.
        ''' </summary>
        Private _LOSS0 As New SRLoss()
        Private _LOSS1 As New SRLoss()
        Private _LOSS2 As New SRLoss()
        Private _LOSS3 As New SRLoss()
        Private _LOSS4 As New SRLoss()
        Private _LOSS5 As New SRLoss()
        Private _LOSS6 As New SRLoss()

        ''' <summary>
        ''' The constructor fills Protection but not SRCase, so a new zone stays detached from any
        ''' case until SRCase is assigned.
        ''' </summary>
        Public Sub New()
            ' Assigns through the property, not the field, so the setter also links the new
            ' SRProtection back to this zone.
            Protection = New SRProtection()
        End Sub

        ''' <summary>
        ''' An empty string rather than Nothing, so Identification is usable before it is set.
        ''' </summary>
        Private _Identification As String = ""
        ''' <summary>
        ''' Stored as a plain Integer with no check, so values other than 0 and 1 are kept as given.
        ''' </summary>
        Private _ZoneLocation As Integer
        ''' <summary>
        ''' The head count and the four presence-time figures are stored independently. Nothing in
        ''' this class derives HoursPresentPerYear from days per week, hours per day or weeks, so
        ''' changing one leaves the others as they were. Being Integers, they cannot hold fractional
        ''' hours.
        ''' </summary>
        Private _NumberOfPersonsInZone As Integer
        Private _HoursPresentPerYear As Integer
        Private _DaysPresentPerWeek As Integer
        Private _HoursPresentPerDay As Integer
        Private _WeeksPresentPerYear As Integer
        Private _NumberOfUsersServedByZone As Integer
        ''' <summary>
        ''' TypeOfSoilOrFloor and ru are separate fields: setting the Integer choice does not update
        ''' ru (or rt), and setting ru does not change the choice.
        ''' </summary>
        Private _TypeOfSoilOrFloor As Integer
        Private _ru As Double
        ''' <summary>
        ''' The same holds for each Integer choice followed by a Double below (rf, rp, KS2, hZ1,
        ''' Lt1, Lf1, Lo1 and on to Lo4). The class never keeps such a pair in step, so code that
        ''' changes one has to set the other itself if the two are meant to agree.
        ''' </summary>
        Private _RiskOfFireOrPhysicalDamage As Integer
        Private _rf As Double
        Private _FireProtectionSystem As Integer
        Private _rp As Double
        Private _ShieldAtZoneBoundary As Integer
        Private _KS2 As Double
        Private _MeshWidth As Integer
        Private _L1DueToSpecialHazard As Integer
        Private _hZ1 As Double
        Private _L1DueToStepAndTouchVoltage As Integer
        Private _Lt1 As Double
        Private _L1DueToFireOrPhysicalDamage As Integer
        Private _Lf1 As Double
        Private _L1DueToOvervoltage As Integer
        Private _Lo1 As Double
        Private _L2DueToFireOrPhysicalDamage As Integer
        Private _Lf2 As Double
        Private _L2DueToOvervoltage As Integer
        Private _Lo2 As Double
        Private _L3DueToFireOrPhysicalDamage As Integer
        Private _Lf3 As Double
        Private _L4DueToSpecialHazard As Integer
        Private _hZ4 As Double
        Private _L4DueToStepAndTouchVoltage As Integer
        Private _Lt4 As Double
        Private _L4DueToFireOrPhysicalDamage As Integer
        Private _Lf4 As Double
        Private _L4DueToOvervoltage As Integer
        Private _Lo4 As Double
        ''' <summary>
        ''' The cost fields are plain Doubles with no range check; zero and negative values are
        ''' stored as given.
        ''' </summary>
        Private _HeritageCost As Double
        Private _costCa As Double
        Private _costCb As Double
        Private _costCc As Double
        Private _costCs As Double
        Private _CostOfFireProtection As Double
        Private _CostOfShieldProtection As Double
        Private _CostOfShockProtection As Double

        Public Property Identification As String
            Get
                Return _Identification
            End Get
            Set(value As String)
                ' As in every setter here except Protection's, the value goes through ModelBase's
                ' SetValue with the property name as a literal string. Renaming a property leaves
                ' that string as it was unless it is edited too.
                SetValue(_Identification, value, "Identification")
            End Set
        End Property

        Public Property ZoneLocation As Integer
            Get
                Return _ZoneLocation
            End Get
            Set(value As Integer)
                SetValue(_ZoneLocation, value, "ZoneLocation")
            End Set
        End Property

        Public Property NumberOfPersonsInZone As Integer
            Get
                Return _NumberOfPersonsInZone
            End Get
            Set(value As Integer)
                SetValue(_NumberOfPersonsInZone, value, "NumberOfPersonsInZone")
            End Set
        End Property

        Public Property HoursPresentPerYear As Integer
            Get
                Return _HoursPresentPerYear
            End Get
            Set(value As Integer)
                SetValue(_HoursPresentPerYear, value, "HoursPresentPerYear")
            End Set
        End Property

        Public Property DaysPresentPerWeek As Integer
            Get
                Return _DaysPresentPerWeek
            End Get
            Set(value As Integer)
                SetValue(_DaysPresentPerWeek, value, "DaysPresentPerWeek")
            End Set
        End Property

        Public Property HoursPresentPerDay As Integer
            Get
                Return _HoursPresentPerDay
            End Get
            Set(value As Integer)
                SetValue(_HoursPresentPerDay, value, "HoursPresentPerDay")
            End Set
        End Property

        Public Property WeeksPresentPerYear As Integer
            Get
                Return _WeeksPresentPerYear
            End Get
            Set(value As Integer)
                SetValue(_WeeksPresentPerYear, value, "WeeksPresentPerYear")
            End Set
        End Property

        Public Property NumberOfUsersServedByZone As Integer
            Get
                Return _NumberOfUsersServedByZone
            End Get
            Set(value As Integer)
                SetValue(_NumberOfUsersServedByZone, value, "NumberOfUsersServedByZone")
            End Set
        End Property

        Public Property TypeOfSoilOrFloor As Integer
            Get
                Return _TypeOfSoilOrFloor
            End Get
            Set(value As Integer)
                SetValue(_TypeOfSoilOrFloor, value, "TypeOfSoilOrFloor")
            End Set
        End Property

        Public Property ru As Double
            Get
                Return _ru
            End Get
            Set(value As Double)
                SetValue(_ru, value, "ru")
            End Set
        End Property

        Public Property RiskOfFireOrPhysicalDamage As Integer
            Get
                Return _RiskOfFireOrPhysicalDamage
            End Get
            Set(value As Integer)
                SetValue(_RiskOfFireOrPhysicalDamage, value, "RiskOfFireOrPhysicalDamage")
            End Set
        End Property

        Public Property rf As Double
            Get
                Return _rf
            End Get
            Set(value As Double)
                SetValue(_rf, value, "rf")
            End Set
        End Property

        Public Property FireProtectionSystem As Integer
            Get
                Return _FireProtectionSystem
            End Get
            Set(value As Integer)
                SetValue(_FireProtectionSystem, value, "FireProtectionSystem")
            End Set
        End Property

        Public Property rp As Double
            Get
                Return _rp
            End Get
            Set(value As Double)
                SetValue(_rp, value, "rp")
            End Set
        End Property

        Public Property ShieldAtZoneBoundary As Integer
            Get
                Return _ShieldAtZoneBoundary
            End Get
            Set(value As Integer)
                SetValue(_ShieldAtZoneBoundary, value, "ShieldAtZoneBoundary")
            End Set
        End Property

        Public Property KS2 As Double
            Get
                Return _KS2
            End Get
            Set(value As Double)
                SetValue(_KS2, value, "KS2")
            End Set
        End Property

        Public Property MeshWidth As Integer
            Get
                Return _MeshWidth
            End Get
            Set(value As Integer)
                SetValue(_MeshWidth, value, "MeshWidth")
            End Set
        End Property

        Public Property L1DueToSpecialHazard As Integer
            Get
                Return _L1DueToSpecialHazard
            End Get
            Set(value As Integer)
                SetValue(_L1DueToSpecialHazard, value, "L1DueToSpecialHazard")
            End Set
        End Property

        Public Property hZ1 As Double
            Get
                Return _hZ1
            End Get
            Set(value As Double)
                SetValue(_hZ1, value, "hZ1")
            End Set
        End Property

        Public Property L1DueToStepAndTouchVoltage As Integer
            Get
                Return _L1DueToStepAndTouchVoltage
            End Get
            Set(value As Integer)
                SetValue(_L1DueToStepAndTouchVoltage, value, "L1DueToStepAndTouchVoltage")
            End Set
        End Property

        Public Property Lt1 As Double
            Get
                Return _Lt1
            End Get
            Set(value As Double)
                SetValue(_Lt1, value, "Lt1")
            End Set
        End Property

        Public Property L1DueToFireOrPhysicalDamage As Integer
            Get
                Return _L1DueToFireOrPhysicalDamage
            End Get
            Set(value As Integer)
                SetValue(_L1DueToFireOrPhysicalDamage, value, "L1DueToFireOrPhysicalDamage")
            End Set
        End Property

        Public Property Lf1 As Double
            Get
                Return _Lf1
            End Get
            Set(value As Double)
                SetValue(_Lf1, value, "Lf1")
            End Set
        End Property

        Public Property L1DueToOvervoltage As Integer
            Get
                Return _L1DueToOvervoltage
            End Get
            Set(value As Integer)
                SetValue(_L1DueToOvervoltage, value, "L1DueToOvervoltage")
            End Set
        End Property

        Public Property Lo1 As Double
            Get
                Return _Lo1
            End Get
            Set(value As Double)
                SetValue(_Lo1, value, "Lo1")
            End Set
        End Property

        Public Property L2DueToFireOrPhysicalDamage As Integer
            Get
                Return _L2DueToFireOrPhysicalDamage
            End Get
            Set(value As Integer)
                SetValue(_L2DueToFireOrPhysicalDamage, value, "L2DueToFireOrPhysicalDamage")
            End Set
        End Property

        Public Property Lf2 As Double
            Get
                Return _Lf2
            End Get
            Set(value As Double)
                SetValue(_Lf2, value, "Lf2")
            End Set
        End Property

        Public Property L2DueToOvervoltage As Integer
            Get
                Return _L2DueToOvervoltage
            End Get
            Set(value As Integer)
                SetValue(_L2DueToOvervoltage, value, "L2DueToOvervoltage")
            End Set
        End Property

        Public Property Lo2 As Double
            Get
                Return _Lo2
            End Get
            Set(value As Double)
                SetValue(_Lo2, value, "Lo2")
            End Set
        End Property

        Public Property L3DueToFireOrPhysicalDamage As Integer
            Get
                Return _L3DueToFireOrPhysicalDamage
            End Get
            Set(value As Integer)
                SetValue(_L3DueToFireOrPhysicalDamage, value, "L3DueToFireOrPhysicalDamage")
            End Set
        End Property

        Public Property Lf3 As Double
            Get
                Return _Lf3
            End Get
            Set(value As Double)
                SetValue(_Lf3, value, "Lf3")
            End Set
        End Property

        Public Property L4DueToSpecialHazard As Integer
            Get
                Return _L4DueToSpecialHazard
            End Get
            Set(value As Integer)
                SetValue(_L4DueToSpecialHazard, value, "L4DueToSpecialHazard")
            End Set
        End Property

        Public Property hZ4 As Double
            Get
                Return _hZ4
            End Get
            Set(value As Double)
                SetValue(_hZ4, value, "hZ4")
            End Set
        End Property

        Public Property L4DueToStepAndTouchVoltage As Integer
            Get
                Return _L4DueToStepAndTouchVoltage
            End Get
            Set(value As Integer)
                SetValue(_L4DueToStepAndTouchVoltage, value, "L4DueToStepAndTouchVoltage")
            End Set
        End Property

        Public Property Lt4 As Double
            Get
                Return _Lt4
            End Get
            Set(value As Double)
                SetValue(_Lt4, value, "Lt4")
            End Set
        End Property

        Public Property L4DueToFireOrPhysicalDamage As Integer
            Get
                Return _L4DueToFireOrPhysicalDamage
            End Get
            Set(value As Integer)
                SetValue(_L4DueToFireOrPhysicalDamage, value, "L4DueToFireOrPhysicalDamage")
            End Set
        End Property

        Public Property Lf4 As Double
            Get
                Return _Lf4
            End Get
            Set(value As Double)
                SetValue(_Lf4, value, "Lf4")
            End Set
        End Property

        Public Property L4DueToOvervoltage As Integer
            Get
                Return _L4DueToOvervoltage
            End Get
            Set(value As Integer)
                SetValue(_L4DueToOvervoltage, value, "L4DueToOvervoltage")
            End Set
        End Property

        Public Property Lo4 As Double
            Get
                Return _Lo4
            End Get
            Set(value As Double)
                SetValue(_Lo4, value, "Lo4")
            End Set
        End Property

        Public Property HeritageCost As Double
            Get
                Return _HeritageCost
            End Get
            Set(value As Double)
                SetValue(_HeritageCost, value, "HeritageCost")
            End Set
        End Property

        ''' <summary>
        ''' costCa to costCs are four separately set Doubles. No total is kept in this class, so any
        ''' sum is left to the code that reads them.
        ''' </summary>
        Public Property costCa As Double
            Get
                Return _costCa
            End Get
            Set(value As Double)
                SetValue(_costCa, value, "costCa")
            End Set
        End Property

        Public Property costCb As Double
            Get
                Return _costCb
            End Get
            Set(value As Double)
                SetValue(_costCb, value, "costCb")
            End Set
        End Property

        Public Property costCc As Double
            Get
                Return _costCc
            End Get
            Set(value As Double)
                SetValue(_costCc, value, "costCc")
            End Set
        End Property

        Public Property costCs As Double
            Get
                Return _costCs
            End Get
            Set(value As Double)
                SetValue(_costCs, value, "costCs")
            End Set
        End Property

        ''' <summary>
        ''' The three protection-measure costs are only stored; nothing here compares them with the
        ''' risk values or with costCa to costCs.
        ''' </summary>
        Public Property CostOfFireProtection As Double
            Get
                Return _CostOfFireProtection
            End Get
            Set(value As Double)
                SetValue(_CostOfFireProtection, value, "CostOfFireProtection")
            End Set
        End Property

        Public Property CostOfShieldProtection As Double
            Get
                Return _CostOfShieldProtection
            End Get
            Set(value As Double)
                SetValue(_CostOfShieldProtection, value, "CostOfShieldProtection")
            End Set
        End Property

        Public Property CostOfShockProtection As Double
            Get
                Return _CostOfShockProtection
            End Get
            Set(value As Double)
                SetValue(_CostOfShockProtection, value, "CostOfShockProtection")
            End Set
        End Property

        Public Property LOSS0 As SRLoss
            Get
                Return _LOSS0
            End Get
            Set(value As SRLoss)
                ' Replacing a whole SRLoss goes through SetValue like the scalar fields. Changes
                ' made inside an existing SRLoss object are not routed through this zone's
                ' setters.
                SetValue(_LOSS0, value, "LOSS0")
            End Set
        End Property

        Public Property LOSS1 As SRLoss
            Get
                Return _LOSS1
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS1, value, "LOSS1")
            End Set
        End Property

        Public Property LOSS2 As SRLoss
            Get
                Return _LOSS2
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS2, value, "LOSS2")
            End Set
        End Property

        Public Property LOSS3 As SRLoss
            Get
                Return _LOSS3
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS3, value, "LOSS3")
            End Set
        End Property

        Public Property LOSS4 As SRLoss
            Get
                Return _LOSS4
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS4, value, "LOSS4")
            End Set
        End Property

        Public Property LOSS5 As SRLoss
            Get
                Return _LOSS5
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS5, value, "LOSS5")
            End Set
        End Property

        Public Property LOSS6 As SRLoss
            Get
                Return _LOSS6
            End Get
            Set(value As SRLoss)
                SetValue(_LOSS6, value, "LOSS6")
            End Set
        End Property

        Public Property Protection As SRProtection
            Get
                Return _Protection
            End Get
            Set(value As SRProtection)
                ' Unlike the other setters, this one bypasses SetValue. Assigning a new protection
                ' therefore does not call ChildChanged on the case from this setter.
                _Protection = value
                ' Links the protection back to its zone. Assigning Nothing only clears the field
                ' and leaves the previous protection's SRZone as it was.
                If value IsNot Nothing Then value.SRZone = Me
            End Set
        End Property

        ''' <summary>
        ''' Not serialized, so it is Nothing after reading from XML until it is assigned. ZoneNo,
        ''' the calculated properties and OnValueChanged read it through _SRCase, the backing field
        ''' of this auto-implemented property, so the two always agree.
        ''' </summary>
        <XmlIgnore>
        Public Property SRCase As SRCase

        Public ReadOnly Property ZoneNo As Integer
            Get
                ' A zone with no case is numbered 0.
                If _SRCase Is Nothing Then Return 0
                ' One-based position in the case's Zones: the first zone gives 1. A zone that the
                ' list does not hold gives -1 + 1 = 0, the same as a detached zone.
                Return _SRCase.Zones.IndexOf(Me) + 1
            End Get
        End Property

        ''' <summary>
        ''' The soil or floor reduction factor the calculator reads for step and touch voltages: the
        ''' same factor as ru.
        ''' </summary>
        Public ReadOnly Property rt As Double
            Get
                ' Reads the ru field directly and has no setter, so rt follows every change to ru
                ' and raises no notification of its own.
                Return _ru
            End Get
        End Property

#Region "Calculated"

        ''' <summary>
        ''' Each calculated property is recomputed on every read by the calculator the case exposes,
        ''' with this zone passed in; nothing is cached here. All of them need SRCase to be set,
        ''' since with a Nothing case the access throws.
        ''' </summary>
        Public ReadOnly Property RAR1 As Double
            Get
                ' Calculator is read from the case on every call, so if the case switches
                ' calculators, the next read already uses the new one.
                Return _SRCase.Calculator.RAR1(Me)
            End Get
        End Property

        Public ReadOnly Property RBR1 As Double
            Get
                Return _SRCase.Calculator.RBR1(Me)
            End Get
        End Property

        Public ReadOnly Property RCR1 As Double
            Get
                Return _SRCase.Calculator.RCR1(Me)
            End Get
        End Property

        Public ReadOnly Property RMR1 As Double
            Get
                Return _SRCase.Calculator.RMR1(Me)
            End Get
        End Property

        ''' <summary>
        ''' R2 has no zone-level A component here: only RBR2, RCR2 and RMR2 exist, and R3 has only
        ''' RBR3. R1 and R4 each have A, B, C and M.
        ''' </summary>
        Public ReadOnly Property RBR2 As Double
            Get
                Return _SRCase.Calculator.RBR2(Me)
            End Get
        End Property

        Public ReadOnly Property RCR2 As Double
            Get
                Return _SRCase.Calculator.RCR2(Me)
            End Get
        End Property

        Public ReadOnly Property RMR2 As Double
            Get
                Return _SRCase.Calculator.RMR2(Me)
            End Get
        End Property

        Public ReadOnly Property RBR3 As Double
            Get
                Return _SRCase.Calculator.RBR3(Me)
            End Get
        End Property

        ''' <summary>
        ''' RAR4 to RMR4 mirror the R1 set for R4. Each delegates to its own calculator method, so
        ''' the formulas live in the calculator and not in this class.
        ''' </summary>
        Public ReadOnly Property RAR4 As Double
            Get
                Return _SRCase.Calculator.RAR4(Me)
            End Get
        End Property

        Public ReadOnly Property RBR4 As Double
            Get
                Return _SRCase.Calculator.RBR4(Me)
            End Get
        End Property

        Public ReadOnly Property RCR4 As Double
            Get
                Return _SRCase.Calculator.RCR4(Me)
            End Get
        End Property

        Public ReadOnly Property RMR4 As Double
            Get
                Return _SRCase.Calculator.RMR4(Me)
            End Get
        End Property

        ''' <summary>
        ''' The per-line components take a zero-based LineIndex into the case's Lines and hand the
        ''' line object, not the index, to the calculator. With two lines, RUR1(0) and RUR1(1) use
        ''' the first and second line; the index must lie within Lines.
        ''' </summary>
        Public ReadOnly Property RUR1(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RUR1(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RVR1(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RVR1(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RWR1(LineIndex As Integer) As Double
            Get
                ' The same zone can be asked about each line in turn: stepping LineIndex over
                ' every position in the case's Lines gives that component for each line once.
                Return _SRCase.Calculator.RWR1(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RZR1(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RZR1(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        ''' <summary>
        ''' Per line, R2 has only the V, W and Z components and R3 only V (RVR3). R1 and R4 each
        ''' have U, V, W and Z.
        ''' </summary>
        Public ReadOnly Property RVR2(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RVR2(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RWR2(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RWR2(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RZR2(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RZR2(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RVR3(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RVR3(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        ''' <summary>
        ''' RUR4 to RZR4 mirror the R1 line components. Since Lines is read on every call, adding or
        ''' removing a line changes which line a given index refers to.
        ''' </summary>
        Public ReadOnly Property RUR4(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RUR4(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RVR4(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RVR4(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RWR4(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RWR4(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

        Public ReadOnly Property RZR4(LineIndex As Integer) As Double
            Get
                Return _SRCase.Calculator.RZR4(Me, _SRCase.Lines(LineIndex))
            End Get
        End Property

#End Region

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' Forwards ModelBase change notifications to the owning case through ChildChanged; a
            ' zone with no case reports nothing.
            If _SRCase IsNot Nothing Then _SRCase.ChildChanged()
        End Sub

    End Class
End Namespace
