' Presents the financial figures of one SRCase for editing, reading and writing straight through
' to its Financial object rather than keeping copies. Editable inputs report the old and new
' values to the undo service before they change the model, while computed figures ignore
' assignments. Another case in the project can be linked as the unprotected case, and its
' CostOfResidualLoss then drives CostOfLoss; a private "None" sentinel stands for no link.
' Handlers on the project's cases, their Financial objects and the case collection keep
' notifications and validation of that link current.
Imports System.ComponentModel.DataAnnotations
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services
Imports MonitoredUndo

Public Class FinancialViewModel
	Inherits ViewModelBase
	Implements IFinancialViewModel, ISupportsUndo

	''' <summary>
	''' All the figures come from this case's Financial object, and its SRProject supplies both the
	''' linkable cases and the event sources.
	''' </summary>
	Private ReadOnly _SRCase As SRCase
	Private ReadOnly _UndoService As IUndoService
	Private _IsSelected As Boolean
	Private _UnprotectedCaseList As List(Of SRCase)
	''' <summary>
	''' The sentinel is compared by reference, and assigning it clears the link.
	''' </summary>
	Private ReadOnly _NullCase As New SRCase With {.CaseName = "None"}
	''' <summary>
	''' Stays Nothing until the UnprotectedCase getter first loads it from the model; after that,
	''' the view model reports this cached value.
	''' </summary>
	Private _UnprotectedCase As SRCase

	Public Sub New(ByVal SRCase As SRCase, ByVal UndoService As IUndoService)
		_SRCase = SRCase
		_UndoService = UndoService

		AddEventHandlers()
	End Sub

#Region "Properties"
	Public Property IsSelected() As Boolean Implements IFinancialViewModel.IsSelected
		Get
			Return _IsSelected
		End Get
		Set(ByVal value As Boolean)
			_IsSelected = value
		End Set
	End Property

	Public Property InterestRate() As Double Implements IFinancialViewModel.InterestRate
		Get
			Return _SRCase.Financial.InterestRate
		End Get
		Set(ByVal value As Double)
			' Equal values skip everything, so they produce no undo entry or notification.
			' OnChanging runs before the write so it still sees the old value, and the other
			' editable figures follow the same pattern.
			If _SRCase.Financial.InterestRate <> value Then
				_UndoService.OnChanging(Me, "InterestRate", _SRCase.Financial.InterestRate, value)
				_SRCase.Financial.InterestRate = value
				RaisePropertyChanged("InterestRate")
			End If
		End Set
	End Property

	Public Property AmortizationRate() As Double Implements IFinancialViewModel.AmortizationRate
		Get
			Return _SRCase.Financial.AmortizationRate
		End Get
		Set(ByVal value As Double)
			If _SRCase.Financial.AmortizationRate <> value Then
				_UndoService.OnChanging(Me, "AmortizationRate", _SRCase.Financial.AmortizationRate, value)
				_SRCase.Financial.AmortizationRate = value
				RaisePropertyChanged("AmortizationRate")
			End If
		End Set
	End Property

	''' <summary>
	''' The model computes this value, but the interface declares it read-write, so the setter
	''' exists and discards the value; AnnualSaving, CostOfProtection and CostOfResidualLoss work
	''' the same way.
	''' </summary>
	Public Property AnnualCostOfProtection() As Double Implements IFinancialViewModel.AnnualCostOfProtection
		Get
			Return _SRCase.Financial.AnnualCostOfProtection
		End Get
		Set(ByVal value As Double)
			' READONLY
		End Set
	End Property

	Public Property AnnualSaving() As Double Implements IFinancialViewModel.AnnualSaving
		Get
			Return _SRCase.Financial.AnnualSaving
		End Get
		Set(ByVal value As Double)
			' READONLY
		End Set
	End Property

	Public Property CostOfLoss() As Double Implements IFinancialViewModel.CostOfLoss
		Get
			Return _SRCase.Financial.CostOfLoss
		End Get
		Set(ByVal value As Double)
			If _SRCase.Financial.CostOfLoss <> value Then
				_UndoService.OnChanging(Me, "CostOfLoss", _SRCase.Financial.CostOfLoss, value)
				_SRCase.Financial.CostOfLoss = value
				RaisePropertyChanged("CostOfLoss")
			End If
		End Set
	End Property

	Public Property CostOfProtection() As Double Implements IFinancialViewModel.CostOfProtection
		Get
			Return _SRCase.Financial.CostOfProtection
		End Get
		Set(ByVal value As Double)
			' READONLY
		End Set
	End Property

	Public Property CostOfResidualLoss() As Double Implements IFinancialViewModel.CostOfResidualLoss
		Get
			Return _SRCase.Financial.CostOfResidualLoss
		End Get
		Set(ByVal value As Double)
			' READONLY
		End Set
	End Property

	Public Property MaintenanceRate() As Double Implements IFinancialViewModel.MaintenanceRate
		Get
			Return _SRCase.Financial.MaintenanceRate
		End Get
		Set(ByVal value As Double)
			If _SRCase.Financial.MaintenanceRate <> value Then
				_UndoService.OnChanging(Me, "MaintenanceRate", _SRCase.Financial.MaintenanceRate, value)
				_SRCase.Financial.MaintenanceRate = value
				RaisePropertyChanged("MaintenanceRate")
			End If
		End Set
	End Property

	Public ReadOnly Property UnprotectedCaseList() As List(Of SRCase) Implements IFinancialViewModel.UnprotectedCaseList
		Get
			' The list is rebuilt on every read from the other cases with ConsiderR4 set, with the
			' sentinel first. Example: cases A (ConsiderR4 on) and B (off), with B still selected,
			' give [B, None, A]; an ineligible selection stays listed so it can still be shown and
			' flagged.
			_UnprotectedCaseList = New List(Of SRCase)(From c In _SRCase.SRProject.Cases Where c.ConsiderR4 And c IsNot _SRCase)
			_UnprotectedCaseList.Insert(0, _NullCase)
			If _UnprotectedCase IsNot Nothing AndAlso Not _UnprotectedCaseList.Contains(_UnprotectedCase) Then
				_UnprotectedCaseList.Insert(0, _UnprotectedCase)
			End If
			Return _UnprotectedCaseList
		End Get
	End Property

	<CustomValidation(GetType(FinancialViewModel), "UnprotectedCaseValidate")>
	Public Property UnprotectedCase() As SRCase Implements IFinancialViewModel.UnprotectedCase
		Get
			' On first read, a null model link maps to the sentinel, so this getter never returns
			' Nothing.
			If _UnprotectedCase Is Nothing Then
				If _SRCase.UnprotectedCase Is Nothing Then
					_UnprotectedCase = _NullCase
				Else
					_UnprotectedCase = _SRCase.UnprotectedCase
				End If
			End If
			Return _UnprotectedCase
		End Get
		Set(ByVal value As SRCase)
			' The body runs only when SetPropertyValue returns True. The sentinel stores index -1
			' and zeroes CostOfLoss, while a real case stores its Index and copies its residual
			' loss, e.g. 1200.0. The CostOfLoss write goes through the property, so it is recorded
			' with the undo service before EndChangeSetBatch runs.
			If SetPropertyValue(_UnprotectedCase, value, Function() UnprotectedCase, _UndoService, True) Then
				If _UnprotectedCase Is _NullCase Then
					_SRCase.UnprotectedCaseIndex = -1
					CostOfLoss = 0.0
				Else
					_SRCase.UnprotectedCaseIndex = _UnprotectedCase.Index
					CostOfLoss = _UnprotectedCase.Financial.CostOfResidualLoss
				End If
				_UndoService.EndChangeSetBatch()
				RaisePropertyChanged(Function() UnprotectedCase)
				ValidateAsync()
			End If
		End Set
	End Property

	''' <summary>
	''' MonitoredUndo asks for this root to find the undo stack, so these changes share a stack with
	''' every object returning the same token.
	''' </summary>
	Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
		Return _UndoService.UndoToken
	End Function

	Public ReadOnly Property CostOfLossEnabled As Boolean Implements IFinancialViewModel.CostOfLossEnabled
		Get
			' Typing CostOfLoss only makes sense with no link, because a link overwrites it.
			' Reading the property here also triggers the lazy load.
			Return UnprotectedCase Is _NullCase
		End Get
	End Property

#End Region
	Private Sub AddEventHandlers()
		' Subscribes to every case present now, including this one. An exception, such as a
		' missing SRProject, stops the subscribing silently.
		Try
			'Cases in Project
			For Each c In _SRCase.SRProject.Cases
				AddHandler c.PropertyChanged, AddressOf SRCase_PropertyChanged
				AddHandler c.Financial.PropertyChanged, AddressOf Financial_PropertyChanged
			Next
			AddHandler _SRCase.SRProject.Cases.CollectionChanged, AddressOf Cases_CollectionChanged

		Catch ex As Exception
		End Try
	End Sub

	Private Sub Financial_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
		Try
			Dim Financial = DirectCast(sender, SRFinancial)
			Select Case e.PropertyName
				' Keeps CostOfLoss in step with the linked case by writing the model directly,
				' which bypasses the property and so records no undo entry.
				Case NameOf(Financial.CostOfResidualLoss)
					If Financial.SRCase Is UnprotectedCase Then
						_SRCase.Financial.CostOfLoss = Financial.CostOfResidualLoss
					End If
			End Select
			' Runs for any case's Financial, not only this case's.
			RaiseDependentPropertyChangedEvents($"Financial.{e.PropertyName}")
		Catch ex As Exception
		End Try
	End Sub

	Private Sub Cases_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

		Try
			' Only Add and Remove move handlers, so cases that arrive by Replace or Reset are not
			' subscribed.
			If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
				For Each c As SRCase In e.NewItems
					AddHandler c.PropertyChanged, AddressOf SRCase_PropertyChanged
					AddHandler c.Financial.PropertyChanged, AddressOf Financial_PropertyChanged
				Next
			ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
				For Each c As SRCase In e.OldItems
					RemoveHandler c.PropertyChanged, AddressOf SRCase_PropertyChanged
					RemoveHandler c.Financial.PropertyChanged, AddressOf Financial_PropertyChanged
				Next
			End If

			' Runs for every action, so a removed linked case gets revalidated.
			RaiseDependentPropertyChangedEvents("SRProject.Cases")
			ValidateAsync()
		Catch ex As Exception
		End Try
	End Sub

	Private Sub SRCase_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
		Try
			RaiseDependentPropertyChangedEvents($"SRCase.{e.PropertyName}")
			ValidateAsync()
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' The CustomValidation attribute names this method; it reads the selection from the validated
	''' instance rather than from obj.
	''' </summary>
	Public Shared Function UnprotectedCaseValidate(ByVal obj As Object, ByVal context As ValidationContext) As ValidationResult
		Try
			Dim UnprotectedCase As SRCase = DirectCast(context.ObjectInstance, IFinancialViewModel).UnprotectedCase
			' The sentinel is recognised by Index -1 together with the name "None", not by
			' reference.
			If UnprotectedCase.Index = -1 And UnprotectedCase.CaseName = "None" Then
				Return ValidationResult.Success
			Else

				' ConsiderR4 is tested first, so a case that fails both tests gets this message.
				If Not UnprotectedCase.ConsiderR4 Then
					Return New ValidationResult("#cannot be connected to selected case", New List(Of String) From {"UnprotectedCase"})
				End If
				If UnprotectedCase.Index = -1 Then
					Return New ValidationResult("#The case has been removed.", New List(Of String) From {"UnprotectedCase"})
				End If
			End If

			UnprotectedCase = Nothing
		Catch ex As Exception
		End Try
		' Also reached on any exception, which counts as success.
		Return ValidationResult.Success
	End Function

End Class
