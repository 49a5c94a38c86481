Namespace Global.StrikeRisk.BusinessObjects.Models
    ''' <summary>
    ''' What the loss calculator was given for one loss value of a zone: persons in the zone (Np),
    ''' persons in the structure (Nt) and hours present per year (Tp).
    ''' </summary>
    Public Class SRLoss
        Public Property Np As Integer
        Public Property Nt As Integer
        Public Property Tp As Double
    End Class
End Namespace
