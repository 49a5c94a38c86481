Imports StrikeRisk.BusinessObjects.Models

Namespace Global.StrikeRisk.BusinessObjects.Serialization

    Public Interface IProjectXmlSerializer
        ''' <summary>Writes the project as XML (.srpx); True on success.</summary>
        Function Serialize(ByVal project As SRProject, ByVal path As String) As Boolean
        ''' <summary>Fills the given project from an .srpx file; throws when the file holds no project.</summary>
        Sub Deserialize(ByVal project As SRProject, ByVal path As String)
    End Interface

End Namespace
