Namespace Global.StrikeRisk.BusinessObjects.Serialization

    Public Class SR1ProjectXmlSerializer
        Inherits XmlFileSerializer(Of SR1Project)
        Implements ISR1ProjectXmlSerializer

        ''' <summary>
        ''' Fills the existing project from the .srp file at path; the paths in CaseReferences stay
        ''' as written, so relative ones are still relative to the .srp folder.
        ''' </summary>
        Public Sub Deserialize(ByVal project As SR1Project, ByVal path As String) Implements ISR1ProjectXmlSerializer.Deserialize
            ReadFile(project, path)
        End Sub

    End Class

End Namespace
