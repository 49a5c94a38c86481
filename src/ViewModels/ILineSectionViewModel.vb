' One section of an incoming line: identification and two Double dimensions are editable, the
' SRLineSection model behind them is read-only, and two table-backed choices sit beside read-only
' Doubles Ca and Ct with their labels.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface ILineSectionViewModel


        Property Identification As String
        Property IsSelected As Boolean
        Property HeightOfLine As Double
        Property LengthOfLine As Double
        ''' <summary>
        ''' Exposes the underlying model object; the reference itself cannot be replaced through
        ''' this interface.
        ''' </summary>
        ReadOnly Property SRLineSection As SRLineSection

        ReadOnly Property Standard As Integer
        ReadOnly Property TypeOfServiceToTheStructureTable As SRTable
        Property TypeOfServiceToTheStructureSelectedItem As SRTableRow
        ReadOnly Property Ca As Double
        ReadOnly Property PresenceOfTransformerTable As SRTable
        Property PresenceOfTransformerSelectedItem As SRTableRow
        ReadOnly Property Ct As Double

        ReadOnly Property Label_Ct As String
        ReadOnly Property Label_Ca As String
        ReadOnly Property Caption As String

    End Interface
End Namespace
