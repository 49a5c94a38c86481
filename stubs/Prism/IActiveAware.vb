' Stand-in for the Prism library (not served by any registry here): own code written from what
' the callers in src/ use, not taken from the library.
Namespace Prism

    ''' <summary>
    ''' An object that knows whether it is active. Commands only answer a monitoring
    ''' CompositeCommand while active; a region sets it on the view it activates or deactivates.
    ''' </summary>
    Public Interface IActiveAware
        Property IsActive As Boolean
        Event IsActiveChanged As EventHandler
    End Interface

End Namespace
