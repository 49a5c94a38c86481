' Read-only file name, directory and full path for one recently used document.
Namespace ViewModels
    Public Interface IMRUViewModel
        ReadOnly Property FileName As String
        ReadOnly Property DirectoryName As String
        ReadOnly Property FullPath As String
    End Interface
End Namespace
