' Stand-in for the Prism library, Prism.Events (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Imports System.Reflection
Imports System.Threading

Namespace Prism.Events

    Public Enum ThreadOption
        ''' <summary>The subscriber runs on the thread that publishes.</summary>
        PublisherThread
        ''' <summary>The subscriber runs on the thread that created the event aggregator.</summary>
        UIThread
    End Enum

    ''' <summary>
    ''' Identifies one subscription, so that it can be unsubscribed.
    ''' </summary>
    Public Class SubscriptionToken
    End Class

    Public Interface IEventAggregator
        Function GetEvent(Of TEventType As {EventBase, New})() As TEventType
    End Interface

    ''' <summary>
    ''' Gives one instance of each event type, shared by every publisher and subscriber.
    ''' </summary>
    Public Class EventAggregator
        Implements IEventAggregator

        Private ReadOnly _Events As New Dictionary(Of Type, EventBase)
        Private ReadOnly _UIContext As SynchronizationContext = SynchronizationContext.Current

        Public Function GetEvent(Of TEventType As {EventBase, New})() As TEventType Implements IEventAggregator.GetEvent
            SyncLock _Events
                Dim found As EventBase = Nothing
                If Not _Events.TryGetValue(GetType(TEventType), found) Then
                    found = New TEventType With {.UIContext = _UIContext}
                    _Events.Add(GetType(TEventType), found)
                End If
                Return DirectCast(found, TEventType)
            End SyncLock
        End Function

    End Class

    Public MustInherit Class EventBase
        ''' <summary>
        ''' The context of the thread that created the aggregator; UIThread subscribers run there.
        ''' </summary>
        Friend Property UIContext As SynchronizationContext
    End Class

    ''' <summary>
    ''' Publish delivers the payload to every live subscriber. A subscriber given with
    ''' keepSubscriberReferenceAlive False is held weakly: once its object is collected, it is dropped.
    ''' </summary>
    Public Class PubSubEvent(Of TPayload)
        Inherits EventBase

        Private ReadOnly _Subscriptions As New List(Of Subscription)

        Public Function Subscribe(action As Action(Of TPayload), threadOption As ThreadOption, keepSubscriberReferenceAlive As Boolean) As SubscriptionToken
            Dim item As New Subscription With {.Token = New SubscriptionToken(), .ThreadOption = threadOption}
            If keepSubscriberReferenceAlive Then
                item.StrongAction = action
            Else
                item.WeakTarget = New WeakReference(action.Target)
                item.Method = action.Method
            End If
            SyncLock _Subscriptions
                _Subscriptions.Add(item)
            End SyncLock
            Return item.Token
        End Function

        Public Sub Unsubscribe(token As SubscriptionToken)
            SyncLock _Subscriptions
                _Subscriptions.RemoveAll(Function(item) item.Token Is token)
            End SyncLock
        End Sub

        Public Sub Publish(payload As TPayload)
            Dim deliveries As New List(Of Tuple(Of ThreadOption, Action(Of TPayload)))
            SyncLock _Subscriptions
                For Each item In _Subscriptions.ToList()
                    Dim action = item.GetAction()
                    If action Is Nothing Then
                        _Subscriptions.Remove(item)
                    Else
                        deliveries.Add(Tuple.Create(item.ThreadOption, action))
                    End If
                Next
            End SyncLock
            For Each delivery In deliveries
                Dim action = delivery.Item2
                If delivery.Item1 = ThreadOption.UIThread AndAlso UIContext IsNot Nothing Then
                    UIContext.Send(Sub(state) action(payload), Nothing)
                Else
                    action(payload)
                End If
            Next
        End Sub

        Private Class Subscription
            Public Token As SubscriptionToken
            Public ThreadOption As ThreadOption
            Public StrongAction As Action(Of TPayload)
            Public WeakTarget As WeakReference
            Public Method As MethodInfo

            ''' <summary>
            ''' The delegate to call, or Nothing when the weakly held subscriber is gone.
            ''' </summary>
            Public Function GetAction() As Action(Of TPayload)
                If StrongAction IsNot Nothing Then Return StrongAction
                Dim target As Object = WeakTarget.Target
                If target Is Nothing Then Return Nothing
                Return DirectCast([Delegate].CreateDelegate(GetType(Action(Of TPayload)), target, Method), Action(Of TPayload))
            End Function
        End Class

    End Class

End Namespace
