' Editable general data for a case: name, title, note and four Consider flags, which are settable
' only here, since every other interface exposes its ConsiderR flags read-only.
Imports StrikeRisk.BusinessObjects.Models

Namespace ViewModels
    Public Interface IGeneralViewModel


        Property CaseName As String
        Property Title As String
        Property ConsiderR1 As Boolean
        Property ConsiderR2 As Boolean
        Property ConsiderR3 As Boolean
        Property ConsiderR4 As Boolean
        Property CaseNote As String
        Property IsSelected As Boolean

    End Interface
End Namespace
