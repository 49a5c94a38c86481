' Supplies read-only text for an About screen. Version, licensee name and company come from the
' settings service, and the EULA, version history and window title are looked up once in localised
' resources. Every value is captured in the constructor, so later changes to settings or resources
' do not show until a new instance is made. LicensedTo and Version are formatted on each read from
' the stored values.
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services

Namespace ViewModels

    Public Class AboutViewModel
        Inherits ViewModelBase

        'Services
        Private ReadOnly licenseService As ILicenseService2

        'Readonly Properties 
        Private ReadOnly _EULA As String
        Private ReadOnly _Version As Version
        Private ReadOnly _UserName As String
        Private ReadOnly _CompanyName As String
        Private ReadOnly _SerialNumber As String
        Private ReadOnly _VersionHistory As String

        'Standard properties 
        Private _Title As String

        'Properties 
        Public ReadOnly Property Title As String
            Get
                Return _Title
            End Get
        End Property

        ''' <summary>
        ''' Values assigned here are discarded, so the text always stays as loaded in the
        ''' constructor.
        ''' </summary>
        Public Property EULA As String
            Get
                Return _EULA
            End Get
            Set(ByVal value As String)

            End Set
        End Property

        ''' <summary>
        ''' Like EULA, writes are ignored.
        ''' </summary>
        Public Property VersionHistory As String
            Get
                Return _VersionHistory
            End Get
            Set(ByVal value As String)

            End Set
        End Property

        Public ReadOnly Property Version As String
            Get
                Return String.Format("Version {0}.{1}.{2}.{3}", _Version.Major, _Version.Minor, _Version.Build, _Version.Revision)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return _UserName
            End Get
        End Property

        Public ReadOnly Property CompanyName As String
            Get
                Return _CompanyName
            End Get
        End Property

        Public ReadOnly Property SerialNumber As String
            Get
                Return _SerialNumber
            End Get
        End Property

        Public ReadOnly Property LicensedTo As String
            Get
                ' Built from the other two properties on each read, so user "A" at company "B"
                ' gives "Licenced to A, B".
                Return "Licenced to " & UserName & ", " & CompanyName
            End Get
        End Property

        'Constructor 
        Public Sub New(ByVal ResourceManagerService As IResourceManagerService, SettingsService As Interfaces.ISettingsService, LicenseService As ILicenseService2)

            _Version = SettingsService.Version
            _UserName = SettingsService.UserName
            _CompanyName = SettingsService.CompanyName
            ' The two long texts come from the CoreFiles resource set, and the title below comes
            ' from CoreStrings.
            _EULA = ResourceManagerService.GetResourceString("CoreFiles", "EULA5")
            _VersionHistory = ResourceManagerService.GetResourceString("CoreFiles", "VersionHistory")
            _Title = ResourceManagerService.GetResourceString("CoreStrings", "AboutView_Title")

            Me.licenseService = LicenseService

        End Sub

    End Class

End Namespace
