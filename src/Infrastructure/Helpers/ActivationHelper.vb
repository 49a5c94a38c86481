Namespace Global.StrikeRisk.Infrastructure.Helpers

    Public NotInheritable Class ActivationHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sets the activity of a view model that takes part in activation; others are left alone.
        ''' </summary>
        Public Shared Sub UpdateActivationStatus(ByVal viewModel As Object, ByVal isActive As Boolean)
            Dim activeAware = TryCast(viewModel, Prism.IActiveAware)
            If activeAware IsNot Nothing Then activeAware.IsActive = isActive
        End Sub

    End Class

End Namespace
