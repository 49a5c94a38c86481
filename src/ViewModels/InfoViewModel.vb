Imports Prism.Events
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Events
Imports StrikeRisk.Resources.Enums
Imports StrikeRisk.Infrastructure.EventMessages
Imports MonitoredUndo
Imports StrikeRisk.Infrastructure.Services


Namespace ViewModels
    ''' <summary>
    ''' Shows and edits the details of the current project. The project is replaced whenever a
    ''' project open, new, save or save-as event arrives, and cleared on close.
    ''' </summary>
    Public Class InfoViewModel
        Inherits ViewModelBase
        Implements IInfoViewModel, ISupportsUndo

#Region "Private Fields"

        ''' <summary>
        ''' _EventAggregator is used only by the Subscribe methods, which look up each Prism event
        ''' type through it while the constructor runs.
        ''' </summary>
        Private ReadOnly _EventAggregator As IEventAggregator
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        ''' <summary>
        ''' _UndoService is passed to every setter's SetPropertyValue call and also supplies the
        ''' token GetUndoRoot returns, so edits here and the undo root come from one service.
        ''' </summary>
        Private ReadOnly _UndoService As IUndoService
        ''' <summary>
        ''' _SRProject holds the project that every property reads and writes. It starts as the
        ''' constructor's argument and is later replaced only through the private SRProject setter,
        ''' which the event handlers call. While it is Nothing the getters fall back to defaults.
        ''' </summary>
        Private _SRProject As SRProject

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Standard, Size, Created and Modified are read only here. They change only when an event
        ''' hands over a project, and the SRProject setter then announces the change.
        ''' </summary>
        Public ReadOnly Property Standard As SR_STANDARD Implements IInfoViewModel.Standard
            Get
                ' With no project loaded, the getters return default values (0, Nothing or an
                ' empty string) instead of failing.
                If Not IsNothing(_SRProject) Then
                    Return _SRProject.Standard
                Else
                    Return 0
                End If
            End Get
        End Property


        Public ReadOnly Property Size As String Implements IInfoViewModel.Size
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Size
                Else
                    ' Size is a String, so the integer 0 is converted and the getter returns "0"
                    ' rather than an empty string when no project is loaded.
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Created and Modified are nullable, so with no project the view receives a missing date
        ''' rather than a default date value.
        ''' </summary>
        Public ReadOnly Property Created As Nullable(Of Date) Implements IInfoViewModel.Created
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Created
                Else
                    Return Nothing
                End If
            End Get
        End Property


        Public ReadOnly Property Modified As Nullable(Of Date) Implements IInfoViewModel.Modified
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Modified
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property Address As String Implements IInfoViewModel.Address
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Address
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                ' The setters dereference _SRProject without a check, so they require a loaded
                ' project.
                If SetPropertyValue(_SRProject.Address, value, Function() Address, _UndoService) Then
                    ' The change is announced only when SetPropertyValue returns True, so a call
                    ' it reports as False sends no notification to the view.
                    RaisePropertyChanged(Function() Address)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Author, CalculationNotes, CalculationRef, Name, Ref and Client follow the same pattern
        ''' as Address. Each returns an empty string with no project and writes through
        ''' SetPropertyValue with the undo service, which needs a loaded project.
        ''' </summary>
        Public Property Author As String Implements IInfoViewModel.Author
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Author
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.Author, value, Function() Author, _UndoService) Then
                    RaisePropertyChanged(Function() Author)
                End If
            End Set
        End Property


        Public Property CalculationNotes As String Implements IInfoViewModel.CalculationNotes
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.CalculationNotes
                Else
                    Return String.Empty
                End If

            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.CalculationNotes, value, Function() CalculationNotes, _UndoService) Then
                    RaisePropertyChanged(Function() CalculationNotes)
                End If
            End Set
        End Property

        Public Property CalculationRef As String Implements IInfoViewModel.CalculationRef
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.CalculationRef
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.CalculationRef, value, Function() CalculationRef, _UndoService) Then
                    RaisePropertyChanged(Function() CalculationRef)
                End If
            End Set
        End Property


        Public Property Name As String Implements IInfoViewModel.Name
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Name
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.Name, value, Function() Name, _UndoService) Then
                    RaisePropertyChanged(Function() Name)
                End If
            End Set
        End Property


        Public Property Ref As String Implements IInfoViewModel.Ref
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Ref
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.Ref, value, Function() Ref, _UndoService) Then
                    RaisePropertyChanged(Function() Ref)
                End If
            End Set
        End Property


        Public Property Client As String Implements IInfoViewModel.Client
            Get
                If (Not IsNothing(_SRProject)) Then
                    Return _SRProject.Client
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                If SetPropertyValue(_SRProject.Client, value, Function() Client, _UndoService) Then
                    RaisePropertyChanged(Function() Client)
                End If
            End Set
        End Property



#End Region

        ''' <summary>
        ''' The injected SRProject is stored straight into the field, bypassing the SRProject
        ''' property, so construction raises no change notification. The subscriptions are made only
        ''' afterwards, so this instance never sees events published before this point.
        ''' </summary>
        Sub New(EventAggregator As IEventAggregator, ResourceManagerService As IResourceManagerService, SRProject As SRProject, UndoService As IUndoService)

            _EventAggregator = EventAggregator
            _ResourceManagerService = ResourceManagerService
            _UndoService = UndoService
            _SRProject = SRProject


            'Subscribe to events
            SubscribeToEvents()

        End Sub

#Region "Project Details"

        ''' <summary>
        ''' Every event handler assigns through this setter, so each open, new, save, save-as or
        ''' close refreshes all bindings, even when the same project instance is assigned again.
        ''' </summary>
        Private Property SRProject As SRProject
            Get
                Return _SRProject
            End Get
            Set(value As SRProject)
                _SRProject = value
                ' SRProject is private, so the bound detail properties (the file's size and dates
                ' change on a save) are announced as well.
                RaisePropertyChanged(Function() SRProject)
                RaisePropertyChanged("")
            End Set
        End Property

        ''' <summary>
        ''' Each token is Nothing until its first subscription. The Subscribe methods keep the token
        ''' so that a later call can remove the earlier handler before adding a new one.
        ''' </summary>
        Private ProjectOpenEventToken As SubscriptionToken
        Private ProjectNewEventToken As SubscriptionToken

        Private ProjectCloseEventToken As SubscriptionToken
        Private SaveProjectEventToken As SubscriptionToken
        Private SaveProjectAsEventToken As SubscriptionToken

        ''' <summary>
        ''' The five subscriptions are independent because each has its own Try block, so a failure
        ''' in one does not stop the others from being made.
        ''' </summary>
        Private Sub SubscribeToEvents()
            'Subscribe to Events
            SubscribeToProjectOpenEvent()
            SubscribeToProjectNewEvent()
            SubscribeToProjectCloseEvent()
            SubscribeToSaveProjectEvent()
            SubscribeToSaveProjectAsEvent()
        End Sub

        Private Sub SubscribeToProjectOpenEvent()
            ' A subscription failure is swallowed, so that event is then not handled.
            Try
                ' GetEvent returns the aggregator's single instance for this event type, so the
                ' Unsubscribe below acts on the same event the stored token came from.
                Dim projectOpenEvent = _EventAggregator.GetEvent(Of ProjectOpenEvent)()
                ' The previous token is dropped first, so calling this again does not subscribe
                ' twice.
                If ProjectOpenEventToken IsNot Nothing Then
                    projectOpenEvent.Unsubscribe(ProjectOpenEventToken)
                End If
                ' UIThread runs the handler on the UI thread, where property notifications are
                ' raised. Passing False makes Prism hold only a weak reference, so the
                ' subscription does not keep this view model alive.
                ProjectOpenEventToken = projectOpenEvent.Subscribe(AddressOf OnProjectOpenEvent,
                    ThreadOption.UIThread, False)

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' This method and the three below repeat the open-event steps, each for its own event type
        ''' and token, so a swallowed failure leaves only that one event unhandled.
        ''' </summary>
        Private Sub SubscribeToProjectNewEvent()
            Try
                Dim projectNewEvent = _EventAggregator.GetEvent(Of ProjectNewEvent)()
                If ProjectNewEventToken IsNot Nothing Then
                    projectNewEvent.Unsubscribe(ProjectNewEventToken)
                End If
                ProjectNewEventToken = projectNewEvent.Subscribe(AddressOf OnProjectNewEvent, ThreadOption.UIThread, _
                                                                 False)

            Catch ex As Exception
            End Try
        End Sub


        Private Sub SubscribeToProjectCloseEvent()
            Try
                Dim projectCloseEvent = _EventAggregator.GetEvent(Of ProjectCloseEvent)()
                If ProjectCloseEventToken IsNot Nothing Then
                    projectCloseEvent.Unsubscribe(ProjectCloseEventToken)
                End If
                ProjectCloseEventToken = projectCloseEvent.Subscribe(AddressOf OnProjectCloseEvent,
                                                                     ThreadOption.UIThread, False)

            Catch ex As Exception
            End Try
        End Sub

        Private Sub SubscribeToSaveProjectEvent()
            Try
                Dim saveProjectEvent = _EventAggregator.GetEvent(Of SaveProjectEvent)()
                If SaveProjectEventToken IsNot Nothing Then
                    saveProjectEvent.Unsubscribe(SaveProjectEventToken)
                End If
                SaveProjectEventToken = saveProjectEvent.Subscribe(AddressOf OnSaveProjectEvent, ThreadOption.UIThread, _
                                                                   False)

            Catch ex As Exception
            End Try
        End Sub

        Private Sub SubscribeToSaveProjectAsEvent()
            Try
                Dim saveProjectAsEvent = _EventAggregator.GetEvent(Of SaveProjectAsEvent)()
                If SaveProjectAsEventToken IsNot Nothing Then
                    saveProjectAsEvent.Unsubscribe(SaveProjectAsEventToken)
                End If
                SaveProjectAsEventToken = saveProjectAsEvent.Subscribe(AddressOf OnSaveProjectAsEvent,
                                                                     ThreadOption.UIThread, False)

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' With the weak subscription, this handler is called only while the view model is still
        ''' alive. The project in the message then replaces the current one and refreshes every
        ''' binding.
        ''' </summary>
        Public Sub OnProjectOpenEvent(msg As ProjectOpenEventMessage)
            SRProject = msg.SRProject


        End Sub

        ''' <summary>
        ''' After a save-as, the project carried by the message replaces the current one, and the
        ''' full refresh from the SRProject setter updates the read-only values shown.
        ''' </summary>
        Private Sub OnSaveProjectAsEvent(msg As SaveProjectAsEventMessage)

            SRProject = msg.SRProject


        End Sub

        ''' <summary>
        ''' A plain save also reassigns the project, and that reassignment is what updates the
        ''' read-only values after saving.
        ''' </summary>
        Private Sub OnSaveProjectEvent(msg As SaveProjectEventMessage)
            SRProject = msg.SRProject
        End Sub

        ''' <summary>
        ''' The message itself is not read. Clearing the project makes the getters return defaults,
        ''' and the setters cannot be used until a new or opened project arrives.
        ''' </summary>
        Private Sub OnProjectCloseEvent(msg As ProjectCloseEventMessage)

            ''Set the project to nothing
            SRProject = Nothing


        End Sub

        ''' <summary>
        ''' A new project replaces the current one the same way an opened project does, through the
        ''' SRProject setter and its full refresh.
        ''' </summary>
        Private Sub OnProjectNewEvent(msg As ProjectNewEventMessage)

            SRProject = msg.SRProject

        End Sub

#End Region


        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            ' Changes are tied to the undo service's token, the same token the other editors
            ' return.
            Return _UndoService.UndoToken
        End Function


    End Class

End Namespace
