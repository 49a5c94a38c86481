' Entry points for opening, creating or loading a sample project.
Namespace ViewModels
Public Interface ICoreViewModel
	Sub TryOpenProject(ByVal fileToOpen As String)
	Sub TryOpenProject()
	Sub TryNewProject(ByVal Optional template As String = "")
	Sub TrySampleProject(ByVal fileToOpen As String)
End Interface
End Namespace
