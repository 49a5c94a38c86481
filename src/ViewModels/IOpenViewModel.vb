Namespace ViewModels
    ''' <summary>
    ''' Marks the Open screen's view model; OpenViewModel implements no members through it.
    ''' </summary>
    Public Interface IOpenViewModel
    End Interface
End Namespace
