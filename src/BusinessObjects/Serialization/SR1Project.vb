Namespace Global.StrikeRisk.BusinessObjects.Serialization

    ''' <summary>
    ''' A legacy (.srp) project as read from its XML file. It lists its cases as paths to case
    ''' files; a relative path is relative to the folder of the .srp file.
    ''' </summary>
    Public Class SR1Project
        Public Property Name As String
        Public Property Address As String
        Public Property Reference As String
        Public Property Notes As String
        Public Property Title As String
        Public Property Author As String
        Public Property CaseReferences As New List(Of SR1CaseReference)
    End Class

    ''' <summary>
    ''' The path of one legacy case file named by a legacy project.
    ''' </summary>
    Public Class SR1CaseReference
        Public Property Path As String
    End Class

End Namespace
