Namespace Global.StrikeRisk.Infrastructure.Services

    Public Interface ISaveFileDialogService
        ''' <summary>
        ''' Asks where to save, offering FileName. Gives the chosen full path, or an empty string when cancelled.
        ''' </summary>
        Function Show(ByVal Title As String, ByVal Filter As String, Optional ByVal FileName As String = "") As String
    End Interface

End Namespace
