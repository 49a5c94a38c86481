' One incoming line, holding an ObservableCollection of section view-models that
' InsertLineSectionCommand and RemoveLineSectionCommand act on, with SelectedSectionIndex pointing
' into it. Most line inputs follow a pattern of a read-only SRTable, a settable SRTableRow
' selection and a settable Double. The line can be tied to one of RemoteStructures through
' ConnectedRemoteStructure, and ConsiderR4 is read-only here.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface ILineViewModel
        ReadOnly Property Standard As Integer
        ReadOnly Property SRLine As SRLine
        ''' <summary>
        ''' As an ObservableCollection it raises CollectionChanged when sections are added or
        ''' removed, which bound lists depend on.
        ''' </summary>
        ReadOnly Property LineSectionViewModels As ObjectModel.ObservableCollection(Of ILineSectionViewModel)

        Property Identification As String
        Property IsSelected As Boolean
        ''' <summary>
        ''' Both SPD settings are Integer values rather than SRTableRow selections, even though
        ''' their candidate rows are offered below as SRTableRow collections.
        ''' </summary>
        Property ServiceEntranceSpd As Integer
        Property CoordinatedSpdSet As Integer
        Property PSPDe As Double
        Property PSPDc As Double
        Property SelectedSectionIndex As Integer
        Property ShieldingGroundingAndIsolation As Integer
        Property CLI As Double
        Property CLD As Double
        ''' <summary>
        ''' A plain List raises no change notifications, so adding or removing structures does not
        ''' update bindings by itself.
        ''' </summary>
        ReadOnly Property RemoteStructures As List(Of SRStructure)
        Property ConnectedRemoteStructure As SRStructure
        Property CostOfServiceProtection As Double
        Property CostOfCoordinatedProtection As Double

        ReadOnly Property InsertLineSectionCommand As Prism.Commands.DelegateCommand
        ReadOnly Property RemoveLineSectionCommand As Prism.Commands.DelegateCommand
        ReadOnly Property ServiceEntranceSpdValues As ObjectModel.ObservableCollection(Of SRTableRow)
        ReadOnly Property CoordinatedSpdSetValues As ObjectModel.ObservableCollection(Of SRTableRow)

        ReadOnly Property IncomingLineTypeTable As SRTable
        Property IncomingLineTypeSelectedItem As SRTableRow
        ReadOnly Property IncomingLineShieldingTable As SRTable
        Property IncomingLineShieldingSelectedItem As SRTableRow
        Property PLD As Double
        Property PLI As Double
        ReadOnly Property InternalWiringTypeTable As SRTable
        Property InternalWiringTypeSelectedItem As SRTableRow
        Property KS3 As Double
        ReadOnly Property ConnectedEquipmentWithstandTable As SRTable
        Property ConnectedEquipmentWithstandSelectedItem As SRTableRow
        Property UW As Double
        ReadOnly Property LineLocationRelativeToSurroundingsTable As SRTable
        Property LineLocationRelativeToSurroundingsSelectedItem As SRTableRow
        Property Cdc As Double

        ReadOnly Property PSPDeLabel As String
        ReadOnly Property PSPDcLabel As String

        ''' <summary>
        ''' Read-only flags that sit next to the settable PSPDe and PSPDc values and their labels.
        ''' </summary>
        ReadOnly Property UserDefinedPSPDe As Boolean
        ReadOnly Property UserDefinedPSPDc As Boolean
        ReadOnly Property Caption As String

        ReadOnly Property ConsiderR4 As Boolean
    End Interface
End Namespace
