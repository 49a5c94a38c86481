' Shows a read-only summary for whichever SRCase is current: the risk figures R1 to R4 (total,
' direct, indirect and tolerable), the case's Consider flags, standard and name, and the risk
' colours from the settings service. The current case comes first from the SummaryRegion context
' and later from CaseSelectedEvent messages. Assigning it through the SRCase property moves the
' PropertyChanged handler to the new case, picks a calculator for the project's standard and calls
' UpdateSummary. UpdateSummary copies the case's figures into the private _Summary structure
' through UpdateView, then raises change notifications so bindings re-read the getters. A
' PropertyChangedEvent from the aggregator repeats that refresh, and case and setting changes are
' forwarded as dependency keys prefixed "SRCase." or "SettingsService.".
Option Explicit On
Imports System.Windows
Imports Microsoft.Win32
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Modules.Core.Views
Imports StrikeRisk.Modules.Core.Messages
Imports Prism.Commands
Imports Prism.Events
Imports Prism.Regions
Imports Prism.Mvvm
Imports StrikeRisk.BusinessObjects
Imports StrikeRisk.BusinessObjects.Enums
Imports StrikeRisk.Resources
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Services
Imports StrikeRisk.DAL.Services
Imports StrikeRisk.Modules.Core.Interfaces
Imports StrikeRisk.Modules.Core.Views.Interfaces
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Infrastructure.EventMessages
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Infrastructure
Imports System.Threading.Tasks

Namespace ViewModels

    Public Class SummaryViewModel
        Inherits ModelBase
        Implements ISummaryViewModel, IRegionMemberLifetime

#Region "Properties"

        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _SettingsService As ISettingsService
        Private ReadOnly _RiskCalculatorService As IRiskCalculatorService
        Private ReadOnly _RegionManager As IRegionManager
        ''' <summary>
        ''' Kept so a later subscribe call can first unsubscribe the earlier one, leaving a single
        ''' subscription.
        ''' </summary>
        Private CaseSelectedEventToken As SubscriptionToken
        Private ReadOnly ProjectOpenEventToken As SubscriptionToken
        Private ReadOnly ProjectNewEventToken As SubscriptionToken
        Private ReadOnly ProjectCloseEventToken As SubscriptionToken
        ''' <summary>
        ''' Kept for the same reason as CaseSelectedEventToken, for the PropertyChangedEvent
        ''' subscription.
        ''' </summary>
        Private PropertyChangedEventToken As SubscriptionToken
        ''' <summary>
        ''' Backing field for SRCase; Nothing means no case is selected, and the getters then yield
        ''' 0, False or Nothing.
        ''' </summary>
        Private _SRCase As SRCase
        ''' <summary>
        ''' Replaced only when a non-Nothing case is assigned, so clearing the case leaves the
        ''' previous calculator here.
        ''' </summary>
        Private _RiskCalculator As IRiskCalculator

#End Region        'Properties


#Region "Constructors"

        ''' <summary>
        ''' The empty Catch swallows any exception. If the region lookup or the cast fails, the
        ''' event subscriptions and the SettingChanged handler below are never attached.
        ''' </summary>
        Public Sub New(EventAggregator As IEventAggregator, SettingsService As ISettingsService, RiskCalculatorService As IRiskCalculatorService, RegionManager As IRegionManager)

            Try

                'Sets local variables
                _EventAggregator = EventAggregator
                ' Both services must be stored before SRCase is assigned, because the setter calls
                ' _RiskCalculatorService.GetCalculator and the colour getters read
                ' _SettingsService.
                _SettingsService = SettingsService
                _RiskCalculatorService = RiskCalculatorService
                _RegionManager = RegionManager
                ' Assigns through the property rather than the field, so the setter attaches the
                ' case's PropertyChanged handler and fills _Summary before any aggregator event
                ' can arrive. CType throws if the context holds another type, ending in the Catch.
                SRCase = CType(_RegionManager.Regions("SummaryRegion").Context, SRCase)  'Bind to current model

                'Subscribe to events
                SubscribeToEvents()

                ' Each changed setting name reaches SettingChanged, which forwards it as a
                ' "SettingsService." key.
                AddHandler _SettingsService.SettingChanged, AddressOf SettingChanged

            Catch ex As Exception
            End Try

        End Sub 'New

#End Region        'Constructor


#Region "Overridden Properties"

        ''' <summary>
        ''' The figure getters read the cached _Summary rather than the case, so they show the
        ''' values as of the last UpdateSummary; the setters discard what is assigned.
        ''' </summary>
        Public Property R1Direct As Double Implements ISummaryViewModel.R1Direct
            Get
                Return _Summary.R1Direct
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R1Indirect As Double Implements ISummaryViewModel.R1Indirect
            Get
                Return _Summary.R1Indirect
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R1Total As Double Implements ISummaryViewModel.R1Total
            Get
                ' R1Total maps to the Summary field R1, which UpdateView copies from the case's
                ' R1; R2 to R4 follow the same pattern.
                Return _Summary.R1
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R2Direct As Double Implements ISummaryViewModel.R2Direct
            Get
                Return _Summary.R2Direct
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R2Indirect As Double Implements ISummaryViewModel.R2Indirect
            Get
                Return _Summary.R2Indirect
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R2Total As Double Implements ISummaryViewModel.R2Total
            Get
                Return _Summary.R2
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R3Direct As Double Implements ISummaryViewModel.R3Direct
            Get
                Return _Summary.R3Direct
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R3Indirect As Double Implements ISummaryViewModel.R3Indirect
            Get
                Return _Summary.R3Indirect
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R3Total As Double Implements ISummaryViewModel.R3Total
            Get
                Return _Summary.R3
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R4Direct As Double Implements ISummaryViewModel.R4Direct
            Get
                Return _Summary.R4Direct
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R4Indirect As Double Implements ISummaryViewModel.R4Indirect
            Get
                Return _Summary.R4Indirect
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R4Total As Double Implements ISummaryViewModel.R4Total
            Get
                Return _Summary.R4
            End Get
            Set(value As Double)
            End Set
        End Property
        ''' <summary>
        ''' With no case this returns 0 directly. Otherwise it returns the cached copy, which
        ''' UpdateView also zeroes when the case is Nothing, so both paths agree.
        ''' </summary>
        Public Property R1Tolerable As Double Implements ISummaryViewModel.R1Tolerable
            Get
                Try
                    If Not IsNothing(_SRCase) Then
                        Return _Summary.R1Tolerable
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R2Tolerable As Double Implements ISummaryViewModel.R2Tolerable
            Get
                Try
                    If Not IsNothing(_SRCase) Then
                        Return _Summary.R2Tolerable
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R3Tolerable As Double Implements ISummaryViewModel.R3Tolerable
            Get
                Try
                    If Not IsNothing(_SRCase) Then
                        Return _Summary.R3Tolerable
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(value As Double)
            End Set
        End Property
        Public Property R4Tolerable As Double Implements ISummaryViewModel.R4Tolerable
            Get
                Try
                    If Not IsNothing(_SRCase) Then
                        Return _Summary.R4Tolerable
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(value As Double)
            End Set
        End Property

#End Region        'Overrides


#Region "Methods"

        ''' <summary>
        ''' Each helper drops its own earlier token first, so calling this again leaves exactly one
        ''' subscription of each kind.
        ''' </summary>
        Private Sub SubscribeToEvents()

            'Adds subscription to case selected event
            SubscribeToCaseSelectedEvent()

            'Adds subscription to event on model changes
            SubscribeToPropertyChangedEvent()

        End Sub 'SubcribeToEvents

        ''' <summary>
        ''' ThreadOption.UIThread makes Prism deliver the message on the UI thread. False keeps only
        ''' a weak reference to this subscriber, so the subscription does not by itself keep the
        ''' view model alive.
        ''' </summary>
        Private Sub SubscribeToCaseSelectedEvent()

            Try

                'Unsubscribe existing subscriptions
                If Not CaseSelectedEventToken Is Nothing Then
                    _EventAggregator.GetEvent(Of CaseSelectedEvent).Unsubscribe(CaseSelectedEventToken)
                End If

                'Adds subscription to case selected event
                CaseSelectedEventToken = _EventAggregator.GetEvent(Of CaseSelectedEvent).Subscribe(AddressOf OnCaseSelectedEvent, ThreadOption.UIThread, False)

            Catch ex As Exception
            End Try

        End Sub 'SubscribeToCaseSelectedEvent

        ''' <summary>
        ''' Same pattern as the case subscription but without a Try, so an exception here propagates
        ''' through SubscribeToEvents to the constructor's Catch.
        ''' </summary>
        Private Sub SubscribeToPropertyChangedEvent()

            'Unsubscribe existing subscriptions
            If Not PropertyChangedEventToken Is Nothing Then
                _EventAggregator.GetEvent(Of PropertyChangedEvent).Unsubscribe(PropertyChangedEventToken)
            End If

            'Adds subscription to property changed event
            PropertyChangedEventToken = _EventAggregator.GetEvent(Of PropertyChangedEvent).Subscribe(AddressOf OnPropertyChangedEvent, ThreadOption.UIThread, False)

        End Sub 'SubscribeToPropertyChangedEvent

        ''' <summary>
        ''' Copies the 16 figures from the current case into _Summary, or zeroes them all when no
        ''' case is set, so the figure getters never read the case directly. The Boolean returns
        ''' convert to the Integer result (True gives -1, False gives 0), and the caller here
        ''' discards it.
        ''' </summary>
        Private Function UpdateView() As Integer

            Try

                If IsNothing(_SRCase) Then
                    'No _SRCase selected

                    With _Summary
                        .R1 = 0
                        .R1Direct = 0
                        .R1Indirect = 0
                        .R1Tolerable = 0

                        .R2 = 0
                        .R2Direct = 0
                        .R2Indirect = 0
                        .R2Tolerable = 0

                        .R3 = 0
                        .R3Direct = 0
                        .R3Indirect = 0
                        .R3Tolerable = 0

                        .R4 = 0
                        .R4Direct = 0
                        .R4Indirect = 0
                        .R4Tolerable = 0
                    End With

                Else
                    'Case is selected

                    With _Summary
                        ' For example, a case whose R1 is 2.5E-5 makes R1Total read 2.5E-5 once
                        ' the change notification that follows is handled.
                        .R1 = _SRCase.R1
                        .R1Direct = _SRCase.R1Direct
                        .R1Indirect = _SRCase.R1Indirect
                        .R1Tolerable = _SRCase.R1Tolerable

                        .R2 = _SRCase.R2
                        .R2Direct = _SRCase.R2Direct
                        .R2Indirect = _SRCase.R2Indirect
                        .R2Tolerable = _SRCase.R2Tolerable

                        .R3 = _SRCase.R3
                        .R3Direct = _SRCase.R3Direct
                        .R3Indirect = _SRCase.R3Indirect
                        .R3Tolerable = _SRCase.R3Tolerable

                        .R4 = _SRCase.R4
                        .R4Direct = _SRCase.R4Direct
                        .R4Indirect = _SRCase.R4Indirect
                        .R4Tolerable = _SRCase.R4Tolerable

                    End With

                End If

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Assigning the property rather than _SRCase makes the setter detach the old case, attach
        ''' the new one and refresh. A message carrying Nothing clears every figure to 0.
        ''' </summary>
        Private Sub OnCaseSelectedEvent(msg As CaseSelectedEventMessage)

            'Binds to current model
            SRCase = msg.SRCase

        End Sub 'OnCaseSelectedEvent

        ''' <summary>
        ''' UpdateSummary recomputes the figures and raises their change events before it returns,
        ''' so the refresh raised next reports the new figures too.
        ''' </summary>
        Private Sub OnPropertyChangedEvent(msg As PropertyChangedEventMessage)

            'Updates the summary data
            UpdateSummary()

            'Update the view
            RaisePropertyChanged("")

        End Sub 'OnPropertyChangedEvent

        ''' <summary>
        ''' A change on the case to ConsiderR1 is forwarded as "SRCase.ConsiderR1", the same string
        ''' given in the CaseDependsUpon attribute on ConsiderR1. The cached figures are not
        ''' recomputed here, only through UpdateSummary.
        ''' </summary>
        Private Sub SRCase_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            'Raises the changed event for dependent properties
            RaiseDependentPropertyChangedEvents("SRCase." & e.PropertyName)

        End Sub 'SRCase_PropertyChanged

#End Region


#Region "Bindable Properties"

        ''' <summary>
        ''' Reads the case's own Standard. The calculator, by contrast, is chosen from the project's
        ''' Standard in the SRCase setter.
        ''' </summary>
        <CaseDependsUpon("SRCase.Standard")>
        Public ReadOnly Property Standard() As Integer Implements ISummaryViewModel.Standard
            Get
                Try
                    If Not IsNothing(_SRCase) Then
                        Return _SRCase.Standard
                    Else
                        Return 0
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The value comes from the settings service on every read, and assignments are ignored;
        ''' the same holds for the other two colours.
        ''' </summary>
        <CaseDependsUpon("SRCase.ExcessiveRiskColour")>
        Public Property ExcessiveRiskColour() As String Implements ISummaryViewModel.ExcessiveRiskColour
            Get
                Return _SettingsService.ExcessiveRiskColour
            End Get
            Set(value As String)
            End Set
        End Property

        <CaseDependsUpon("SRCase.TolerableRiskColour")>
        Public Property TolerableRiskColour() As String Implements ISummaryViewModel.TolerableRiskColour
            Get
                Return _SettingsService.TolerableRiskColour
            End Get
            Set(value As String)
            End Set
        End Property

        <CaseDependsUpon("SRCase.ZeroRiskColour")>
        Public Property ZeroRiskColour() As String Implements ISummaryViewModel.ZeroRiskColour
            Get
                Return _SettingsService.ZeroRiskColour
            End Get
            Set(value As String)
            End Set
        End Property

        ''' <summary>
        ''' Prefixes the setting name, so a setting named X becomes the key "SettingsService.X". Any
        ''' exception raised while notifying is swallowed.
        ''' </summary>
        Private Sub SettingChanged(Setting As String)

            Try
                RaiseDependentPropertyChangedEvents("SettingsService." & Setting)
            Catch ex As Exception
            End Try

        End Sub 'SettingChanged

        ''' <summary>
        ''' Nothing when no case is selected. The "SRCase" key matches the one UpdateSummary raises
        ''' after each refresh.
        ''' </summary>
        <DependsUpon("SRCase")>
        Public ReadOnly Property CaseName() As String
            Get
                Return _SRCase?.CaseName
            End Get
        End Property

        ''' <summary>
        ''' False tells Prism regions not to keep this view model alive once its view is
        ''' deactivated.
        ''' </summary>
        Public ReadOnly Property KeepAlive As Boolean Implements IRegionMemberLifetime.KeepAlive
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' AndAlso short-circuits, so with no case this yields False without dereferencing _SRCase;
        ''' the other three flags behave alike.
        ''' </summary>
        <CaseDependsUpon("SRCase.ConsiderR1")>
        Public ReadOnly Property ConsiderR1() As Boolean Implements ISummaryViewModel.ConsiderR1
            Get
                Return _SRCase IsNot Nothing AndAlso _SRCase.ConsiderR1
            End Get
        End Property

        <CaseDependsUpon("SRCase.ConsiderR2")>
        Public ReadOnly Property ConsiderR2() As Boolean Implements ISummaryViewModel.ConsiderR2
            Get
                Return _SRCase IsNot Nothing AndAlso _SRCase.ConsiderR2
            End Get
        End Property

        <CaseDependsUpon("SRCase.ConsiderR3")>
        Public ReadOnly Property ConsiderR3() As Boolean Implements ISummaryViewModel.ConsiderR3
            Get
                Return _SRCase IsNot Nothing AndAlso _SRCase.ConsiderR3
            End Get
        End Property

        <CaseDependsUpon("SRCase.ConsiderR4")>
        Public ReadOnly Property ConsiderR4() As Boolean Implements ISummaryViewModel.ConsiderR4
            Get
                Return _SRCase IsNot Nothing AndAlso _SRCase.ConsiderR4
            End Get
        End Property

        ''' <summary>
        ''' Private, so every case change goes through this setter, whether it comes from the
        ''' constructor or from a CaseSelectedEvent.
        ''' </summary>
        Private Property SRCase As SRCase
            Get
                Return _SRCase
            End Get
            Set(value As SRCase)

                'If changing cases is the first case that events are unsubscribed from
                If Not IsNothing(_SRCase) Then
                    ' Detaching from the old case first stops its later PropertyChanged events
                    ' from reaching this view model. Assigning the same case again detaches and
                    ' reattaches it, leaving one handler.
                    RemoveHandler SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                End If

                'Sets the necessary object
                _SRCase = value

                'If setting new event then it is added to the event list so that it can be unsubscribed
                If Not IsNothing(_SRCase) Then
                    AddHandler SRCase.PropertyChanged, AddressOf SRCase_PropertyChanged
                End If

                'Sets the calculator object
                If Not IsNothing(_SRCase) Then
                    ' The calculator follows the project's Standard, not the case-level Standard
                    ' exposed by the Standard property.
                    _RiskCalculator = _RiskCalculatorService.GetCalculator(_SRCase.SRProject.Standard)
                End If

                'Updates the summary data
                UpdateSummary()

            End Set
        End Property

#End Region


#Region "Continuing Properties"

        'Summary variables
        Private Structure Summary
            ''' <summary>
            ''' Cache of the displayed figures: four groups of total, direct, indirect and
            ''' tolerable. UpdateView sets each field by name, so the declaration order has no
            ''' effect.
            ''' </summary>
            Public R4Tolerable As Double
            Public R4Indirect As Double
            Public R4 As Double
            Public R4Direct As Double
            Public R3Tolerable As Double
            Public R3Indirect As Double
            Public R3Direct As Double
            Public R3 As Double
            Public R2Tolerable As Double
            Public R2Indirect As Double
            Public R2Direct As Double
            Public R2 As Double
            Public R1Tolerable As Double
            Public R1Indirect As Double
            Public R1 As Double
            Public R1Direct As Double
        End Structure
        ''' <summary>
        ''' Starts with every field at 0, so the figure getters read 0 until the first
        ''' UpdateSummary.
        ''' </summary>
        Private _Summary As Summary


        ''' <summary>
        ''' This is an Async Sub, so any exception ends here. The dependent change events are raised
        ''' once the update has finished, on the calling context.
        ''' </summary>
        Private Async Sub UpdateSummary()

            ' Task.FromResult runs UpdateView before the task exists, so the Await finds a
            ' completed task and continues without yielding.
            Try

                'Updates the summary view
                Await UpdateViewAsync()

                'Raises the changed event for dependent properties
                RaiseDependentPropertyChangedEvents("SRCase")
                ' The figures (R1Total..., not marked DependsUpon) are told here, once they are new.
                RaisePropertyChanged("")

            Catch ex As Exception
            End Try

        End Sub 'UpdateSummary

        ''' <summary>
        ''' UpdateView runs on the calling (UI) thread, so two updates never write _Summary at once,
        ''' and bindings are told of the change after the Await in UpdateSummary.
        ''' </summary>
        Private Async Function UpdateViewAsync() As Task(Of Integer)

            'Returns when task is complete
            Return Await Task.FromResult(UpdateView())

        End Function

#End Region        'Continuing Properties

    End Class 'SummaryViewModel

End Namespace
