' Stand-in for the Prism library, Prism.Interactivity.InteractionRequest (not served by any
' registry here): own code written from what the callers in src/ use, not taken from the library.
Imports System.Windows

Namespace Prism.Interactivity.InteractionRequest

    ''' <summary>
    ''' The content of an interaction, with the title its window shows.
    ''' </summary>
    Public Class Notification
        Public Property Title As String
    End Class

    ''' <summary>
    ''' Content that wants to know the window showing it and the notification it came with.
    ''' </summary>
    Public Interface IPopupWindowActionAware
        Property HostWindow As Window
        Property HostNotification As Notification
    End Interface

    Public Class InteractionRequestedEventArgs
        Inherits EventArgs

        Private ReadOnly _Context As Notification
        Private ReadOnly _Callback As Action

        Public Sub New(context As Notification, callback As Action)
            _Context = context
            _Callback = callback
        End Sub

        Public ReadOnly Property Context As Notification
            Get
                Return _Context
            End Get
        End Property

        ''' <summary>
        ''' To be called by the view when the interaction is over; it calls the raiser's callback.
        ''' </summary>
        Public ReadOnly Property Callback As Action
            Get
                Return _Callback
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Raise hands the context to whatever view handles Raised (for example a popup window); the
    ''' callback runs with the context when that view calls back.
    ''' </summary>
    Public Class InteractionRequest(Of T As Notification)
        Public Event Raised As EventHandler(Of InteractionRequestedEventArgs)

        Public Sub Raise(context As T, callback As Action(Of T))
            RaiseEvent Raised(Me, New InteractionRequestedEventArgs(context, Sub() callback?.Invoke(context)))
        End Sub
    End Class

End Namespace
