' Structures page: a collection of structure view-models with Prism commands to insert and remove
' them, a separate ObservableCollection of SRStructure models with a settable PrimaryStructure,
' and a structure shield choice with a settable KS1.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface IStructuresViewModel
        Property IsSelected As Boolean
        Property SelectedIndex As Integer
        ReadOnly Property StructureViewModels As ObjectModel.ObservableCollection(Of IStructureViewModel)
        ReadOnly Property RemoveStructureCommand As Prism.Commands.DelegateCommand
        ReadOnly Property InsertStructureCommand As Prism.Commands.DelegateCommand

        ReadOnly Property Structures As ObjectModel.ObservableCollection(Of SRStructure)
        Property PrimaryStructure As SRStructure
        ''' <summary>
        ''' MeshWidth is a settable Integer with its own MeshWidthApplyCommand, typed as a plain
        ''' ICommand unlike the DelegateCommand insert and remove commands.
        ''' </summary>
        Property MeshWidth As Integer

        ReadOnly Property StructureShieldTable As SRTable
        Property StructureShieldSelectedItem As SRTableRow
        Property KS1 As Double


        ReadOnly Property MeshWidthApplyCommand As Windows.Input.ICommand
    End Interface
End Namespace
