' List of line view-models with Prism DelegateCommands to insert and remove entries and a settable
' SelectedIndex; IZonesViewModel has the same shape.
Namespace ViewModels
    Public Interface ILinesViewModel

        Property IsSelected As Boolean
        ReadOnly Property LineViewModels As System.Collections.ObjectModel.ObservableCollection(Of ILineViewModel)

        ReadOnly Property InsertLineCommand As Prism.Commands.DelegateCommand
        ReadOnly Property RemoveLineCommand As Prism.Commands.DelegateCommand
        Property SelectedIndex As Integer
    End Interface
End Namespace
