Imports System.Xml.Serialization
Imports StrikeRisk.Infrastructure.BaseClasses

Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' Measures protecting the persons of a zone: against step and touch voltages of a flash to the
    ''' structure (PA, from the calculator) and against touch voltages of a flash to a line (PTU:
    ''' insulation 0.01, warning notices 0.1, physical restrictions 0, multiplied).
    ''' </summary>
    Public Class SRProtection
        Inherits ModelBase

        ''' <summary>
        ''' The first four flags are measures against step and touch voltages: None reads them, and
        ''' the calculator's PA values take this object. The three PTU flags feed only NonePTU and
        ''' PTU.
        ''' </summary>
        Private _InsulationOfExposedConductor As Boolean
        Private _EffectiveSoilEquipotentialization As Boolean
        Private _WarningNotices As Boolean
        Private _PhysicalRestrictions As Boolean
        Private _InsulationOfExposedConductorPTU As Boolean
        Private _WarningNoticesPTU As Boolean
        Private _PhysicalRestrictionsPTU As Boolean

        Public Property InsulationOfExposedConductor As Boolean
            Get
                Return _InsulationOfExposedConductor
            End Get
            Set(value As Boolean)
                SetValue(_InsulationOfExposedConductor, value, "InsulationOfExposedConductor")
            End Set
        End Property

        Public Property EffectiveSoilEquipotentialization As Boolean
            Get
                Return _EffectiveSoilEquipotentialization
            End Get
            Set(value As Boolean)
                SetValue(_EffectiveSoilEquipotentialization, value, "EffectiveSoilEquipotentialization")
            End Set
        End Property

        Public Property WarningNotices As Boolean
            Get
                Return _WarningNotices
            End Get
            Set(value As Boolean)
                SetValue(_WarningNotices, value, "WarningNotices")
            End Set
        End Property

        Public Property PhysicalRestrictions As Boolean
            Get
                Return _PhysicalRestrictions
            End Get
            Set(value As Boolean)
                SetValue(_PhysicalRestrictions, value, "PhysicalRestrictions")
            End Set
        End Property

        Public Property InsulationOfExposedConductorPTU As Boolean
            Get
                Return _InsulationOfExposedConductorPTU
            End Get
            Set(value As Boolean)
                SetValue(_InsulationOfExposedConductorPTU, value, "InsulationOfExposedConductorPTU")
            End Set
        End Property

        Public Property WarningNoticesPTU As Boolean
            Get
                Return _WarningNoticesPTU
            End Get
            Set(value As Boolean)
                SetValue(_WarningNoticesPTU, value, "WarningNoticesPTU")
            End Set
        End Property

        Public Property PhysicalRestrictionsPTU As Boolean
            Get
                Return _PhysicalRestrictionsPTU
            End Get
            Set(value As Boolean)
                SetValue(_PhysicalRestrictionsPTU, value, "PhysicalRestrictionsPTU")
            End Set
        End Property

        ''' <summary>
        ''' Not written to XML. PA and its factors read the calculator through it, so it and its
        ''' SRCase must be set before those values are read.
        ''' </summary>
        <XmlIgnore>
        Public Property SRZone As SRZone

        Public ReadOnly Property None As Boolean
            Get
                ' True only when none of the four PA measures is chosen.
                Return Not (_InsulationOfExposedConductor Or _EffectiveSoilEquipotentialization Or _WarningNotices Or _PhysicalRestrictions)
            End Get
        End Property

        Public ReadOnly Property NonePTU As Boolean
            Get
                ' True only when none of the three PTU measures is chosen. In that case PTU is 1.
                Return Not (_InsulationOfExposedConductorPTU Or _WarningNoticesPTU Or _PhysicalRestrictionsPTU)
            End Get
        End Property

        Public ReadOnly Property PTU As Double
            Get
                ' The factors multiply. Insulation together with warning notices gives 0.01 * 0.1
                ' = 0.001, and physical restrictions make PTU 0 whatever else is set.
                Return PTUb * PTUc * PTUd
            End Get
        End Property

        Public ReadOnly Property PTUb As Double
            Get
                Return If(_InsulationOfExposedConductorPTU, 0.01, 1)
            End Get
        End Property

        Public ReadOnly Property PTUc As Double
            Get
                Return If(_WarningNoticesPTU, 0.1, 1)
            End Get
        End Property

        Public ReadOnly Property PTUd As Double
            Get
                Return If(_PhysicalRestrictionsPTU, 0, 1)
            End Get
        End Property

#Region "Calculated"

        Public ReadOnly Property PA As Double
            Get
                ' The calculator works out PA from this object. The result is whatever the
                ' calculator returns, and nothing is stored here.
                Return SRZone.SRCase.Calculator.PA(Me)
            End Get
        End Property

        Public ReadOnly Property PAb As Double
            Get
                Return SRZone.SRCase.Calculator.PAb(Me)
            End Get
        End Property

        Public ReadOnly Property PAc As Double
            Get
                Return SRZone.SRCase.Calculator.PAc(Me)
            End Get
        End Property

        Public ReadOnly Property PAd As Double
            Get
                Return SRZone.SRCase.Calculator.PAd(Me)
            End Get
        End Property

        Public ReadOnly Property PAe As Double
            Get
                Return SRZone.SRCase.Calculator.PAe(Me)
            End Get
        End Property

#End Region

        Protected Overrides Sub OnValueChanged(propertyName As String)
            ' Every derived value is announced after any flag changes, since PTU depends on the
            ' PTU flags, None on the others, and the calculator may read any of them.
            For Each calculated In {"None", "NonePTU", "PTU", "PTUb", "PTUc", "PTUd", "PA", "PAb", "PAc", "PAd", "PAe"}
                RaisePropertyChanged(calculated)
            Next
            ' The case is told only when both the zone and the zone's case are attached. An
            ' unattached protection only notifies its own bindings.
            If SRZone IsNot Nothing AndAlso SRZone.SRCase IsNot Nothing Then SRZone.SRCase.ChildChanged()
        End Sub

    End Class
End Namespace
