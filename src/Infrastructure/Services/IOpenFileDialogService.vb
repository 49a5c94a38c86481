Namespace Global.StrikeRisk.Infrastructure.Services

    Public Interface IOpenFileDialogService
        ''' <summary>
        ''' Asks for an existing file. Gives its full path, or an empty string when cancelled.
        ''' </summary>
        Function Show(ByVal Title As String, ByVal Filter As String) As String
    End Interface

End Namespace
