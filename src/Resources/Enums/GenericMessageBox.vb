Namespace Global.StrikeRisk.Resources.Enums

    ' The values are those of WPF's MessageBoxButton, MessageBoxResult and MessageBoxImage, so the
    ' WPF message box service converts them directly.

    Public Enum GenericMessageBoxButton
        Ok = 0
        YesNoCancel = 3
        YesNo = 4
    End Enum

    Public Enum GenericMessageBoxResult
        Cancel = 2
        Yes = 6
        No = 7
    End Enum

    Public Enum GenericMessageBoxIcon
        None = 0
        [Error] = 16
    End Enum

End Namespace
