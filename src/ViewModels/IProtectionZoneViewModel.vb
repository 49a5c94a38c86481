' Shock-protection options for one zone: Boolean flags plus settable Doubles PA to PAe and
' CostOfShockProtection. A second group, marked Risk 4 and suffixed PTU, repeats the None,
' insulation, warning and restriction flags without a soil equipotentialization flag. PTUEnabled
' and ConsiderR4 cannot be changed through this interface.
Namespace ViewModels
    Public Interface IProtectionZoneViewModel
        Property IsSelected As Boolean
        Property Identification As String
        ''' <summary>
        ''' None is an ordinary settable Boolean; nothing in this contract makes it exclusive with
        ''' the other flags.
        ''' </summary>
        Property None As Boolean
        Property InsulationOfExposedConductor As Boolean
        Property EffectiveSoilEquipotentialization As Boolean
        Property WarningNotices As Boolean
        Property PhysicalRestrictions As Boolean
        Property PA As Double
        Property PAb As Double
        Property PAc As Double
        Property PAd As Double
        Property PAe As Double
        Property CostOfShockProtection As Double
        ReadOnly Property Caption As String

        'Risk 4
        Property NonePTU As Boolean
        Property InsulationOfExposedConductorPTU As Boolean
        Property WarningNoticesPTU As Boolean
        Property PhysicalRestrictionsPTU As Boolean
        Property PTU As Double
        Property PTUb As Double
        Property PTUc As Double
        Property PTUd As Double

        ReadOnly Property Standard As Integer
        ReadOnly Property PTUEnabled As Boolean
        ReadOnly Property ConsiderR4 As Boolean
    End Interface
End Namespace
