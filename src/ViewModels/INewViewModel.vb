Namespace ViewModels
    ''' <summary>
    ''' Marks the New screen's view model; NewViewModel implements no members through it.
    ''' </summary>
    Public Interface INewViewModel
    End Interface
End Namespace
