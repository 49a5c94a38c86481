' Project information: the standard, size and timestamps are read-only, while the descriptive text
' fields are settable.
Namespace ViewModels
    Public Interface IInfoViewModel

        ''' <summary>
        ''' Unlike the other interfaces, which expose Standard as an Integer, this one uses the
        ''' SR_STANDARD enum.
        ''' </summary>
        ReadOnly Property Standard As Resources.Enums.SR_STANDARD
        ReadOnly Property Size As String

        ''' <summary>
        ''' Both timestamps are nullable, so readers must check HasValue before using them.
        ''' </summary>
        ReadOnly Property Created As Nullable(Of DateTime)
        ReadOnly Property Modified As Nullable(Of DateTime)

        Property Name As String
        Property Client As String
        Property Address As String
        Property Ref As String
        Property CalculationRef As String
        Property CalculationNotes As String
        Property Author As String


    End Interface
End Namespace
