Namespace Global.StrikeRisk.Infrastructure.Localisation

    ''' <summary>
    ''' Gives the text held under a key in one of the assembly's resource sets ("CoreStrings", "CoreFiles").
    ''' </summary>
    Public Interface IResourceManagerService
        Function GetResourceString(ByVal ResourceSet As String, ByVal Key As String) As String
    End Interface

End Namespace
