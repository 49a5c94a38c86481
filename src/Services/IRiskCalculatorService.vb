' Contract that returns an IRiskCalculator for a standard passed as an Integer.
Imports StrikeRisk.Resources.Enums

Namespace Services
Public Interface IRiskCalculatorService
	Function GetCalculator(ByVal Standard As Integer) As IRiskCalculator
End Interface
End Namespace
