' One structure: editable identification, an Integer ShapeValue and four Double dimensions, the
' read-only SRStructure model, and the location choice as a read-only SRTable with a settable
' SRTableRow and a settable Cd.
Imports StrikeRisk.BusinessObjects.Models
Namespace ViewModels
    Public Interface IStructureViewModel
        Property IsSelected As Boolean
        Property Identification As String
        ''' <summary>
        ''' Shape is an Integer code, not a table row, so this contract does not limit which values
        ''' it can take.
        ''' </summary>
        Property ShapeValue As Integer
        Property Dimension4 As Double
        Property Dimension3 As Double
        Property Dimension2 As Double
        Property Dimension1 As Double
        ReadOnly Property SRStructure As SRStructure

        ReadOnly Property Standard As Integer
        ReadOnly Property CdLabel As String
        ReadOnly Property Caption As String

        'Location Factor
        ReadOnly Property LocationRelativeToSurroundingsTable As SRTable
        Property LocationRelativeToSurroundingsSelectedItem As SRTableRow
        Property Cd As Double
    End Interface
End Namespace
