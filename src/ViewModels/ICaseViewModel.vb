' Contract for a case view model: one sub view model for each section of the case, the underlying
' SRCase, tab and selection state, and the standard.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace ViewModels
Public Interface ICaseViewModel
	ReadOnly Property GeneralViewModel() As IGeneralViewModel
	ReadOnly Property EnvironmentViewModel() As IEnvironmentViewModel
	ReadOnly Property StructuresViewModel() As IStructuresViewModel
	ReadOnly Property LinesViewModel() As ILinesViewModel
	ReadOnly Property ZonesViewModel() As IZonesViewModel
	ReadOnly Property ProtectionViewModel() As IProtectionViewModel
	ReadOnly Property FinancialViewModel() As IFinancialViewModel
	ReadOnly Property SRCase As SRCase
	Property SelectedTabIndex() As Integer
	Property IsSelected() As Boolean
	''' <summary>
	''' Typed as Integer, matching the parameter of IRiskCalculatorService.GetCalculator.
	''' </summary>
	ReadOnly Property Standard() As Integer
End Interface
End Namespace
