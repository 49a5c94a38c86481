Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' MessageBoxService implements this by casting each enum to its WPF counterpart by number and
    ''' returning the button the user pressed.
    ''' </summary>
    Public Interface IMessageBoxService
        Function Show(ByVal Message As String, ByVal Caption As String, ByVal Button As GenericMessageBoxButton, Optional ByVal Icon As GenericMessageBoxIcon = GenericMessageBoxIcon.None) As GenericMessageBoxResult
    End Interface

End Namespace
