Imports StrikeRisk.BusinessObjects.Models

Namespace Global.StrikeRisk.BusinessObjects.Serialization

    ''' <summary>
    ''' Adds nothing of its own: both interface members hand the work to the XmlFileSerializer(Of
    ''' SRProject) base.
    ''' </summary>
    Public Class ProjectXmlSerializer
        Inherits XmlFileSerializer(Of SRProject)
        Implements IProjectXmlSerializer

        Public Function Serialize(ByVal project As SRProject, ByVal path As String) As Boolean Implements IProjectXmlSerializer.Serialize
            ' Returns WriteFile's result unchanged as the success flag.
            Return WriteFile(project, path)
        End Function

        Public Sub Deserialize(ByVal project As SRProject, ByVal path As String) Implements IProjectXmlSerializer.Deserialize
            ' Fills the caller's project in place instead of returning a new one.
            ReadFile(project, path)
        End Sub

    End Class

End Namespace
