Namespace ViewModels
    ''' <summary>
    ''' Marks the Template screen's view model; TemplateViewModel implements no members through it.
    ''' </summary>
    Public Interface ITemplateViewModel
    End Interface
End Namespace
