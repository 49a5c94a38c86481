' Hands out one of the injected risk calculators, using the standard number directly as an index
' into the array it was given.
Namespace Services

    Public Class RiskCalculatorService
        Implements IRiskCalculatorService

        Private ReadOnly _RiskCalculators() As IRiskCalculator

        Public Sub New(RiskCalculators() As IRiskCalculator)
            Me._RiskCalculators = RiskCalculators
        End Sub

        Public Function GetCalculator(Standard As Integer) As IRiskCalculator Implements IRiskCalculatorService.GetCalculator
            ' A standard outside the array bounds throws IndexOutOfRangeException.
            Return Me._RiskCalculators(Standard)
        End Function

    End Class

End Namespace
