' Stand-in for the MonitoredUndo library (not served by any registry here): own code written
' from what the callers in src/ use, not taken from the library.
Namespace MonitoredUndo

    ''' <summary>
    ''' An object whose changes are recorded on the undo stack of the root it gives.
    ''' </summary>
    Public Interface ISupportsUndo
        Function GetUndoRoot() As Object
    End Interface

End Namespace
