Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' Shows the Win32 open dialog that WPF offers. Holds no WPF-typed field, so only Show needs WPF.
    ''' </summary>
    Public Class OpenFileDialogService
        Implements IOpenFileDialogService

        Public Function Show(ByVal Title As String, ByVal Filter As String) As String Implements IOpenFileDialogService.Show
            Dim dialog As New Microsoft.Win32.OpenFileDialog With {.Title = Title, .Filter = Filter}
            If dialog.ShowDialog() = True Then Return dialog.FileName
            Return String.Empty
        End Function

    End Class

End Namespace
