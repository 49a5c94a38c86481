Namespace Global.StrikeRisk.Resources.Enums
    ''' <summary>
    ''' The standard a project is assessed against. The value indexes RiskCalculatorService's calculators.
    ''' </summary>
    Public Enum SR_STANDARD
        NONE = -1
        BS_EN_STD = 0
        EN_62305_2 = 1
    End Enum
End Namespace
