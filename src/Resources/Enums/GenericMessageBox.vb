Namespace Global.StrikeRisk.Resources.Enums

    ' The values are those of WPF's MessageBoxButton, MessageBoxResult and MessageBoxImage, so the
    ' WPF message box service converts them directly.

    Public Enum GenericMessageBoxButton
        Ok = 0
        OkCancel = 1
        YesNoCancel = 3
        YesNo = 4
    End Enum

    Public Enum GenericMessageBoxResult
        None = 0
        Ok = 1
        Cancel = 2
        Yes = 6
        No = 7
    End Enum

    Public Enum GenericMessageBoxIcon
        None = 0
        [Error] = 16
        Question = 32
        Warning = 48
        Information = 64
    End Enum

End Namespace
