' Serves the home page as a Prism region member. Prism keeps it alive after navigation and always
' accepts it as the navigation target, so one instance is reused. Its only bindable state is the
' recent documents region width, which is read and written through the settings service rather
' than stored here. Both navigation callbacks do nothing.
Imports Prism.Infrastructure
Imports Prism.Events
Imports StrikeRisk.Infrastructure.Services
Imports Prism.Regions

Namespace ViewModels
    Public Class HomeViewModel
        Implements IHomeViewModel, IRegionMemberLifetime, INavigationAware


        Private ReadOnly _CoreViewModel As ICoreViewModel
        Private ReadOnly _OpenFileDialogService As IOpenFileDialogService, _SettingsService As Interfaces.ISettingsService

        Public Sub New(CoreViewModel As ICoreViewModel, OpenFileDialogService As IOpenFileDialogService, SettingsService As Interfaces.ISettingsService)

            _CoreViewModel = CoreViewModel
            _OpenFileDialogService = OpenFileDialogService
            _SettingsService = SettingsService
        End Sub


        ''' <summary>
        ''' True keeps this instance in the region after the user navigates away, so returning shows
        ''' the same object and its state.
        ''' </summary>
        Public ReadOnly Property KeepAlive As Boolean Implements IRegionMemberLifetime.KeepAlive
            Get
                Return True
            End Get
        End Property


#Region "Public Properties"

        ''' <summary>
        ''' Passes straight through to the settings service, so a width changed here is what that
        ''' service holds.
        ''' </summary>
        Public Property HomeRecentDocumentsRegionWidth As String
            Get
                Return _SettingsService.HomeRecentDocumentsRegionWidth
            End Get
            Set(value As String)
                _SettingsService.HomeRecentDocumentsRegionWidth = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Always True, so Prism reuses the existing instance instead of creating a new one on each
        ''' navigation.
        ''' </summary>
        Public Function IsNavigationTarget(ByVal navigationContext As NavigationContext) As Boolean Implements Prism.Regions.INavigationAware.IsNavigationTarget
            Return True
        End Function

        Public Sub OnNavigatedFrom(ByVal navigationContext As NavigationContext) Implements Prism.Regions.INavigationAware.OnNavigatedFrom
        End Sub

        Public Sub OnNavigatedTo(ByVal navigationContext As NavigationContext) Implements Prism.Regions.INavigationAware.OnNavigatedTo

        End Sub


    End Class

End Namespace
