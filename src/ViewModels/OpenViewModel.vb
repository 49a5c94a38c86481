' Empty IOpenViewModel implementation with no state and a parameterless constructor.
Namespace ViewModels

    Public Class OpenViewModel
        Implements IOpenViewModel

        Public Sub New()

        End Sub

    End Class

End Namespace
