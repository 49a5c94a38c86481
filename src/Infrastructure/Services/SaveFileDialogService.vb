Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' Shows the Win32 save dialog that WPF offers. Holds no WPF-typed field, so only Show needs WPF.
    ''' </summary>
    Public Class SaveFileDialogService
        Implements ISaveFileDialogService

        Public Function Show(ByVal Title As String, ByVal Filter As String, Optional ByVal FileName As String = "") As String Implements ISaveFileDialogService.Show
            Dim dialog As New Microsoft.Win32.SaveFileDialog With {.Title = Title, .Filter = Filter, .FileName = FileName}
            If dialog.ShowDialog() = True Then Return dialog.FileName
            Return String.Empty
        End Function

    End Class

End Namespace
