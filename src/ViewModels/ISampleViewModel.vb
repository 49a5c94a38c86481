' Same three read-only path strings as IMRUViewModel, so both can be bound the same way.
Namespace ViewModels
    Public Interface ISampleViewModel
        ReadOnly Property FileName As String
        ReadOnly Property DirectoryName As String
        ReadOnly Property FullPath As String
    End Interface
End Namespace
