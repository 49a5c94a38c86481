Namespace Global.StrikeRisk.BusinessObjects.Serialization

    Public Class SR1CaseXmlSerializer
        Inherits XmlFileSerializer(Of SR1Case)
        Implements ISR1CaseXmlSerializer

        ''' <summary>
        ''' Fills the existing case in place from the XML file at path; on an unreadable file it
        ''' throws before any property of the case changes.
        ''' </summary>
        Public Sub Deserialize(ByVal [case] As SR1Case, ByVal path As String) Implements ISR1CaseXmlSerializer.Deserialize
            ReadFile([case], path)
        End Sub

    End Class

End Namespace
