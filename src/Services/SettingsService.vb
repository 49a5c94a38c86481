Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq
Imports StrikeRisk.Modules.Core.Interfaces

Namespace Services

    ''' <summary>
    ''' Keeps the settings as named strings in an XML file under the user's application data. The file
    ''' is read when the service is created and written by Save; a setting missing from it has its default.
    ''' </summary>
    Public Class SettingsService
        Implements ISettingsService

        ''' <summary>
        ''' Shared and settable, so it can point elsewhere before the first instance is made. The
        ''' constructor reads from it and Save writes to it.
        ''' </summary>
        Public Shared Property FilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "StrikeRisk", "Settings.xml")

        ''' <summary>
        ''' Keyed by the property name that CallerMemberName supplies, e.g. "CasesRegionWidth". It
        ''' holds only settings read from the file or set since.
        ''' </summary>
        Private ReadOnly _Settings As New Dictionary(Of String, String)

        Public Event SettingChanged(ByVal Setting As String) Implements ISettingsService.SettingChanged

        Public Sub New()
            If File.Exists(FilePath) Then
                For Each element In XDocument.Load(FilePath).Root.Elements("Setting")
                    ' Each element needs a Name attribute. When a name repeats, the last value
                    ' read is kept.
                    _Settings(element.Attribute("Name").Value) = element.Value
                Next
            End If
        End Sub

        ''' <summary>
        ''' The setting named after the calling property, or DefaultValue when it has none.
        ''' </summary>
        Private Function GetSetting(ByVal DefaultValue As String, <CallerMemberName> Optional ByVal Name As String = Nothing) As String
            Dim value As String = Nothing
            ' A stored value always wins. The default applies only to names never read or set.
            If _Settings.TryGetValue(Name, value) Then Return value
            Return DefaultValue
        End Function

        Private Sub SetSetting(ByVal Value As String, <CallerMemberName> Optional ByVal Name As String = Nothing)
            Dim current As String = Nothing
            ' Setting an unchanged value raises nothing. A first set equal to the default is still
            ' stored and raised, because the name was absent: setting ZeroRiskColour to
            ' "#FFE0E0E0" on a fresh file adds it.
            If _Settings.TryGetValue(Name, current) AndAlso current = Value Then Return
            _Settings(Name) = Value
            ' Setters do not persist anything. A change stays in memory only, unless Save is
            ' called.
            RaiseEvent SettingChanged(Name)
        End Sub

        Public Sub Save() Implements ISettingsService.Save
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
            ' Writes only stored names, so settings never set keep following their coded defaults.
            Call New XDocument(New XElement("Settings", _Settings.Select(Function(setting) New XElement("Setting", New XAttribute("Name", setting.Key), setting.Value)))).Save(FilePath)
        End Sub

        ''' <summary>
        ''' The version of the running program.
        ''' </summary>
        Public ReadOnly Property Version As Version Implements ISettingsService.Version
            Get
                ' GetEntryAssembly is Nothing when there is no managed entry point, as under some
                ' test hosts. This assembly's version is used then.
                Return If(Assembly.GetEntryAssembly(), GetType(SettingsService).Assembly).GetName().Version
            End Get
        End Property

        Public ReadOnly Property UserName As String Implements ISettingsService.UserName
            Get
                ' UserName and CompanyName have no setter, so they change only through the
                ' settings file. UserName defaults to the Windows account name.
                Return GetSetting(Environment.UserName)
            End Get
        End Property

        Public ReadOnly Property CompanyName As String Implements ISettingsService.CompanyName
            Get
                Return GetSetting(String.Empty)
            End Get
        End Property

        Public Property ExcessiveRiskColour As String Implements ISettingsService.ExcessiveRiskColour
            Get
                ' Colours are held as text in #AARRGGBB form, as the defaults show.
                Return GetSetting("#FFFF9999")
            End Get
            Set(ByVal value As String)
                ' Each setter passes its own name implicitly, so renaming a property orphans its
                ' stored value in existing files.
                SetSetting(value)
            End Set
        End Property

        Public Property TolerableRiskColour As String Implements ISettingsService.TolerableRiskColour
            Get
                Return GetSetting("#FF99E699")
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

        Public Property ZeroRiskColour As String Implements ISettingsService.ZeroRiskColour
            Get
                Return GetSetting("#FFE0E0E0")
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

        Public Property CompanyLogo As String Implements ISettingsService.CompanyLogo
            Get
                Return GetSetting(String.Empty)
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

        Public Property LargeCompanyLogo As String Implements ISettingsService.LargeCompanyLogo
            Get
                Return GetSetting(String.Empty)
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

        ''' <summary>
        ''' A GridLength as text, e.g. "300" or "*".
        ''' </summary>
        Public Property HomeRecentDocumentsRegionWidth As String Implements ISettingsService.HomeRecentDocumentsRegionWidth
            Get
                Return GetSetting("350")
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

        Public Property CasesRegionWidth As String Implements ISettingsService.CasesRegionWidth
            Get
                Return GetSetting("220")
            End Get
            Set(ByVal value As String)
                SetSetting(value)
            End Set
        End Property

    End Class

End Namespace
