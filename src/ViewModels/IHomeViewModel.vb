Namespace ViewModels
    ''' <summary>
    ''' Marks the Home screen's view model; HomeViewModel implements no members through it.
    ''' </summary>
    Public Interface IHomeViewModel
    End Interface
End Namespace
