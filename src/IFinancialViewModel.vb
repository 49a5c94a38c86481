' Contract for the financial inputs and results of one case, plus the linked unprotected case and
' its choice list. Computed figures are declared read-write, so implementers must supply setters.
Imports System.ComponentModel.DataAnnotations
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources
Imports MonitoredUndo
Imports StrikeRisk.Infrastructure.Enums
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services

Public Interface IFinancialViewModel
	Property IsSelected() As Boolean
	Property InterestRate() As Double
	Property AmortizationRate() As Double
	Property MaintenanceRate() As Double
	Property CostOfProtection() As Double
	Property AnnualCostOfProtection() As Double
	Property CostOfLoss() As Double
	Property CostOfResidualLoss() As Double
	Property AnnualSaving() As Double
	ReadOnly Property UnprotectedCaseList() As List(Of SRCase)
	Property UnprotectedCase() As SRCase
	''' <summary>
	''' FinancialViewModel returns True only while no case is linked.
	''' </summary>
	ReadOnly Property CostOfLossEnabled() As Boolean

End Interface
