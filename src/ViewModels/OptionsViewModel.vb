' Edits two logo file paths for an options view, a normal logo and a large company logo. Both
' paths are read from the settings service at construction. Each browse command opens a file
' dialog and accepts the chosen path only if that file exists. OK copies both paths back to the
' settings service and saves, so edits stay local to this instance until OK runs, and closing
' without OK leaves the settings unchanged.
Imports System.ComponentModel
Imports System.IO
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Infrastructure.Localisation

Namespace ViewModels

    'The view model for the Options view 
    Public Class OptionsViewModel
        Implements INotifyPropertyChanged

        'Fields
        Public ReadOnly _SettingsService As Interfaces.ISettingsService
        Private ReadOnly _OpenFileDialogService As IOpenFileDialogService
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        'Readonly properties 
        Private ReadOnly _OKCommand As Object
        Private ReadOnly _BrowseCommand As Object
        Private ReadOnly _LargeBrowseCommand As Object
        'Standard properties 
        Private _BrowseLogoTitle As String
        Private _BrowseLogoFilter As String
        Private _CompanyLogo As String
        Private _LargeCompanyLogo As String

        'Properties 
        Public Property CompanyLogo As String
            Get
                Return _CompanyLogo
            End Get
            Set(ByVal value As String)
                ' There is no equality check, so every assignment raises notification even when
                ' the path is unchanged.
                _CompanyLogo = value
                RaisePropertyChanged("CompanyLogo")
            End Set
        End Property

        Public Property LargeCompanyLogo As String
            Get
                Return _LargeCompanyLogo
            End Get
            Set(ByVal value As String)
                _LargeCompanyLogo = value
                RaisePropertyChanged("LargeCompanyLogo")
            End Set
        End Property

        'Constructor 
        Public Sub New(SettingsService As Interfaces.ISettingsService,
                   OpenFileDialogService As IOpenFileDialogService,
                   ResourceManagerService As IResourceManagerService)

            _SettingsService = SettingsService
            _OpenFileDialogService = OpenFileDialogService
            _ResourceManagerService = ResourceManagerService

            _OKCommand = New Prism.Commands.DelegateCommand(AddressOf OKCommandDelegate)
            _BrowseCommand = New Prism.Commands.DelegateCommand(AddressOf BrowseCommandDelegate)
            _LargeBrowseCommand = New Prism.Commands.DelegateCommand(AddressOf LargeBrowseCommandDelegate)

            ' Both steps must run before any browse command, which uses the title and filter
            ' loaded here.
            InitaliseResourceStrings()
            InitaliseSettings()


        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        'Commands 
        Public ReadOnly Property OkCommand As System.Windows.Input.ICommand
            Get
                Return _OKCommand
            End Get
        End Property
        Private Sub OKCommandDelegate()
            ' The fields are written directly, and the property setters keep them current, so they
            ' hold the latest edited paths.
            _SettingsService.CompanyLogo = _CompanyLogo
            _SettingsService.LargeCompanyLogo = _LargeCompanyLogo
            _SettingsService.Save()
        End Sub

        Public ReadOnly Property BrowseCommand As System.Windows.Input.ICommand
            Get
                Return _BrowseCommand
            End Get
        End Property
        Private Sub BrowseCommandDelegate()
            ' File.Exists returns False for Nothing, an empty string or a missing file, so any
            ' such result from the dialog leaves the logo unchanged.
            Dim f = _OpenFileDialogService.Show(_BrowseLogoTitle, _BrowseLogoFilter)
            If File.Exists(f) Then
                CompanyLogo = f
            End If
        End Sub

        Public ReadOnly Property LargeBrowseCommand As System.Windows.Input.ICommand
            Get
                Return _LargeBrowseCommand
            End Get
        End Property
        Private Sub LargeBrowseCommandDelegate()
            ' Uses the same title and filter as the normal logo; only the target property differs.
            Dim f = _OpenFileDialogService.Show(_BrowseLogoTitle, _BrowseLogoFilter)
            If File.Exists(f) Then
                LargeCompanyLogo = f
            End If
        End Sub

        Private Sub InitaliseResourceStrings()
            ' A failing lookup is swallowed, which leaves the title and filter as Nothing when the
            ' dialog is shown.
            Try
                _BrowseLogoTitle = _ResourceManagerService.GetResourceString("CoreStrings", "OptionsViewModel_BrowseLogoTitle")
                _BrowseLogoFilter = _ResourceManagerService.GetResourceString("CoreStrings", "OptionsViewModel_BrowseLogoFilter")
            Catch ex As Exception

            End Try
        End Sub

        Private Sub InitaliseSettings()
            ' Assigned to the fields rather than the properties, so no change notification is
            ' raised during construction.
            _CompanyLogo = _SettingsService.CompanyLogo
            _LargeCompanyLogo = _SettingsService.LargeCompanyLogo
        End Sub

    End Class

End Namespace
