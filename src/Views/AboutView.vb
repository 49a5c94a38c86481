Imports System.Windows
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' The About window (CoreViewModel shows it with ShowDialog): version, licensee, licence text
    ''' and version history of the given AboutViewModel, laid out in Views/AboutView.xaml.
    ''' </summary>
    Public Class AboutView
        Inherits Window

        Public Sub New(AboutViewModel As AboutViewModel)
            DataContext = AboutViewModel
            Title = AboutViewModel.Title
            Width = 640
            Height = 480
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            Dim mainWindow As Window = Application.Current?.MainWindow
            If mainWindow IsNot Nothing AndAlso mainWindow.IsLoaded Then Owner = mainWindow
            Content = Application.LoadComponent(New Uri("/StrikeRiskModulesCore;component/Views/AboutView.xaml", UriKind.Relative))
        End Sub

    End Class

End Namespace
