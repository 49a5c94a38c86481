Imports Prism.Events
Imports StrikeRisk.Infrastructure.EventMessages

Namespace Global.StrikeRisk.Infrastructure.Events

    ''' <summary>
    ''' Prism pub/sub event types. Publishers and subscribers reach each one through
    ''' IEventAggregator.GetEvent(Of T), and its message class decides what travels with it.
    ''' </summary>
    Public Class ProjectOpenEvent : Inherits PubSubEvent(Of ProjectOpenEventMessage) : End Class
    Public Class ProjectNewEvent : Inherits PubSubEvent(Of ProjectNewEventMessage) : End Class
    ''' <summary>
    ''' ProjectCloseEventMessage drops its constructor argument, so subscribers learn only that a
    ''' close happened.
    ''' </summary>
    Public Class ProjectCloseEvent : Inherits PubSubEvent(Of ProjectCloseEventMessage) : End Class
    Public Class SaveProjectEvent : Inherits PubSubEvent(Of SaveProjectEventMessage) : End Class
    Public Class SaveProjectAsEvent : Inherits PubSubEvent(Of SaveProjectAsEventMessage) : End Class
    Public Class CaseSelectedEvent : Inherits PubSubEvent(Of CaseSelectedEventMessage) : End Class
    ''' <summary>
    ''' The case and zone added and removed messages likewise keep nothing, so a handler gets no
    ''' reference to the item concerned.
    ''' </summary>
    Public Class CaseAddedEvent : Inherits PubSubEvent(Of CaseAddedEventMessage) : End Class
    Public Class CaseRemovedEvent : Inherits PubSubEvent(Of CaseRemovedEventMessage) : End Class
    Public Class ZoneAddedEvent : Inherits PubSubEvent(Of ZoneAddedEventMessage) : End Class
    Public Class ZoneRemovedEvent : Inherits PubSubEvent(Of ZoneRemovedEventMessage) : End Class
    ''' <summary>Published by the undo service for every recorded edit, undo and redo.</summary>
    Public Class PropertyChangedEvent : Inherits PubSubEvent(Of PropertyChangedEventMessage) : End Class

End Namespace
