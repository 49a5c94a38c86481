Imports System.Windows
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' Shows the WPF message box. Holds no WPF-typed field, so only Show needs WPF.
    ''' </summary>
    Public Class MessageBoxService
        Implements IMessageBoxService

        Public Function Show(ByVal Message As String, ByVal Caption As String, ByVal Button As GenericMessageBoxButton, Optional ByVal Icon As GenericMessageBoxIcon = GenericMessageBoxIcon.None) As GenericMessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(Message, Caption, CType(Button, MessageBoxButton), CType(Icon, MessageBoxImage)), GenericMessageBoxResult)
        End Function

    End Class

End Namespace
