Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' The most recently used project files, newest first, kept between runs.
    ''' </summary>
    Public Interface IMRUService
        ReadOnly Property MRUList As IEnumerable(Of String)
        Sub AddMRUItem(ByVal Path As String)
        Event MRUListChanged()
    End Interface

End Namespace
