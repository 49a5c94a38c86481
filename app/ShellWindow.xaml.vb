Imports System.ComponentModel
Imports StrikeRisk.Infrastructure.Commands

''' <summary>
''' The main window: a menu over the global commands and the host of the ApplicationRegion. Closing
''' goes through the ShutdownCommand, which may cancel it (the open project's save prompt).
''' </summary>
Class ShellWindow

    Private ReadOnly _GlobalCommands As IGlobalCommands

    Public Sub New(GlobalCommands As IGlobalCommands)
        InitializeComponent()
        _GlobalCommands = GlobalCommands
        DataContext = GlobalCommands
    End Sub

    Private Sub ShellWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        _GlobalCommands.ShutdownCommand.Execute(e)
    End Sub

    Private Sub Exit_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

End Class
