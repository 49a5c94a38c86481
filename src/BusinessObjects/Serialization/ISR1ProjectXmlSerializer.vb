Namespace Global.StrikeRisk.BusinessObjects.Serialization

    Public Interface ISR1ProjectXmlSerializer
        ''' <summary>Fills the given legacy project from an .srp file.</summary>
        Sub Deserialize(ByVal project As SR1Project, ByVal path As String)
    End Interface

End Namespace
