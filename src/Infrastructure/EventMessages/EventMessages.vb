Imports StrikeRisk.BusinessObjects.Models

Namespace Global.StrikeRisk.Infrastructure.EventMessages

    ''' <summary>Carries the project that was opened.</summary>
    Public Class ProjectOpenEventMessage
        Public Sub New(ByVal SRProject As SRProject)
            Me.SRProject = SRProject
        End Sub
        Public ReadOnly Property SRProject As SRProject
    End Class

    ''' <summary>Carries the project that was created.</summary>
    Public Class ProjectNewEventMessage
        Public Sub New(ByVal SRProject As SRProject)
            Me.SRProject = SRProject
        End Sub
        Public ReadOnly Property SRProject As SRProject
    End Class

    ''' <summary>Tells that the project is closing (no subscriber reads the project).</summary>
    Public Class ProjectCloseEventMessage
        Public Sub New(ByVal SRProject As SRProject)
        End Sub
    End Class

    ''' <summary>Carries the project that was saved.</summary>
    Public Class SaveProjectEventMessage
        Public Sub New(ByVal SRProject As SRProject)
            Me.SRProject = SRProject
        End Sub
        Public ReadOnly Property SRProject As SRProject
    End Class

    ''' <summary>Carries the project that was saved under a new name.</summary>
    Public Class SaveProjectAsEventMessage
        Public Sub New(ByVal SRProject As SRProject)
            Me.SRProject = SRProject
        End Sub
        Public ReadOnly Property SRProject As SRProject
    End Class

    ''' <summary>Carries the case that was selected.</summary>
    Public Class CaseSelectedEventMessage
        Public Sub New(ByVal SRCase As SRCase)
            Me.SRCase = SRCase
        End Sub
        Public ReadOnly Property SRCase As SRCase
    End Class

    ''' <summary>Tells that a case was added (no subscriber reads the case).</summary>
    Public Class CaseAddedEventMessage
        Public Sub New(ByVal SRCase As SRCase)
        End Sub
    End Class

    ''' <summary>Tells that a case was removed (no subscriber reads the case).</summary>
    Public Class CaseRemovedEventMessage
        Public Sub New(ByVal SRCase As SRCase)
        End Sub
    End Class

    ''' <summary>Tells that a zone was added (no subscriber reads the zone).</summary>
    Public Class ZoneAddedEventMessage
        Public Sub New(ByVal SRZone As SRZone)
        End Sub
    End Class

    ''' <summary>Tells that a zone was removed (no subscriber reads the zone).</summary>
    Public Class ZoneRemovedEventMessage
        Public Sub New(ByVal SRZone As SRZone)
        End Sub
    End Class

    ''' <summary>Carries the name of an edited property or collection, e.g. "Zones".</summary>
    Public Class PropertyChangedEventMessage
        Public Sub New(ByVal PropertyName As String)
            Me.PropertyName = PropertyName
        End Sub
        Public ReadOnly Property PropertyName As String
    End Class

End Namespace
