' Exposes a single command for starting a new project.
Namespace ViewModels
    Public Interface ITemplatesViewModel
        ReadOnly Property NewProjectCommand As Windows.Input.ICommand
    End Interface
End Namespace
