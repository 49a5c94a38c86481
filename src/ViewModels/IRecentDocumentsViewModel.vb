' Recent documents as an observable collection of IMRUViewModel, with commands to open a project
' or a sample project.
Namespace ViewModels
    Public Interface IRecentDocumentsViewModel
        ReadOnly Property MRUViewModels As ObjectModel.ObservableCollection(Of IMRUViewModel)
        ReadOnly Property OpenProjectCommand As Windows.Input.ICommand
        ReadOnly Property SampleProjectCommand As Windows.Input.ICommand

    End Interface

End Namespace
