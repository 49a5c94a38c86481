Imports System.Windows
Imports System.Windows.Controls
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' The Options window (CoreViewModel shows it with ShowDialog), laid out in
    ''' Views/OptionsView.xaml: the logo files of the given OptionsViewModel and the risk colours of
    ''' the settings service. OK writes the colours, runs the view model's OkCommand (which stores
    ''' the logos and saves the settings) and closes; Cancel closes and changes nothing.
    ''' </summary>
    Public Class OptionsView
        Inherits Window

        Private ReadOnly _OptionsViewModel As OptionsViewModel
        Private ReadOnly _Content As FrameworkElement

        Public Sub New(OptionsViewModel As OptionsViewModel, SettingsService As ISettingsService)
            _OptionsViewModel = OptionsViewModel
            DataContext = OptionsViewModel
            Title = Global.StrikeRisk.Resources.CoreStrings.StrikeRisk_Options
            SizeToContent = SizeToContent.WidthAndHeight
            ResizeMode = ResizeMode.NoResize
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            Dim mainWindow As Window = Application.Current?.MainWindow
            If mainWindow IsNot Nothing AndAlso mainWindow.IsLoaded Then Owner = mainWindow
            _Content = CType(Application.LoadComponent(New Uri("/StrikeRiskModulesCore;component/Views/OptionsView.xaml", UriKind.Relative)), FrameworkElement)
            CType(_Content.FindName("ColoursPanel"), FrameworkElement).DataContext = SettingsService
            AddHandler CType(_Content.FindName("OkButton"), Button).Click, AddressOf OkButton_Click
            Content = _Content
        End Sub

        Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs)
            For Each colour In {"ExcessiveRiskColour", "TolerableRiskColour", "ZeroRiskColour"}
                CType(_Content.FindName(colour), TextBox).GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Next
            _OptionsViewModel.OkCommand.Execute(Nothing)
            DialogResult = True
        End Sub

    End Class

End Namespace
