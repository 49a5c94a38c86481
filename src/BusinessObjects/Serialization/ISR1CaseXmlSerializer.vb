Namespace Global.StrikeRisk.BusinessObjects.Serialization

    Public Interface ISR1CaseXmlSerializer
        ''' <summary>Fills the given legacy case from its case file.</summary>
        Sub Deserialize(ByVal [case] As SR1Case, ByVal path As String)
    End Interface

End Namespace
