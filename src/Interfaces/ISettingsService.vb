Namespace Global.StrikeRisk.Modules.Core.Interfaces

    ''' <summary>
    ''' The user's settings. Changes are kept between runs once Save is called.
    ''' </summary>
    Public Interface ISettingsService
        ReadOnly Property Version As Version
        ReadOnly Property UserName As String
        ReadOnly Property CompanyName As String
        Property ExcessiveRiskColour As String
        Property TolerableRiskColour As String
        Property ZeroRiskColour As String
        Property CompanyLogo As String
        Property LargeCompanyLogo As String
        Property HomeRecentDocumentsRegionWidth As String
        Property CasesRegionWidth As String
        Sub Save()
        ''' <summary>
        ''' Raised with the setting's property name when its value changes.
        ''' </summary>
        Event SettingChanged(ByVal Setting As String)
    End Interface

End Namespace
