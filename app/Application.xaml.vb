Imports StrikeRisk.Modules.Core

''' <summary>
''' Composes the program through the Bootstrapper, then shows the shell over its region manager and
''' global commands.
''' </summary>
Class Application

    Protected Overrides Sub OnStartup(e As StartupEventArgs)
        MyBase.OnStartup(e)

        Dim bootstrapper As New Bootstrapper()
        bootstrapper.Run()

        Dim shell As New ShellWindow(bootstrapper.GlobalCommands)
        StrikeRisk.Views.RegionHost.SetRegionManager(shell, bootstrapper.RegionManager)
        MainWindow = shell
        shell.Show()
    End Sub

End Class
