Imports StrikeRisk.BusinessObjects.Models

Namespace Global.StrikeRisk.BusinessObjects.Serialization

    ''' <summary>
    ''' A legacy case as read from its XML case file. Table values are the legacy row indexes.
    ''' </summary>
    Public Class SR1Case
        ''' <summary>
        ''' Plain auto-implemented properties with no change notification, unlike the
        ''' ModelBase-derived models; the object only carries values.
        ''' </summary>
        Public Property Name As String
        Public Property Title As String
        Public Property Notes As String
        ''' <summary>
        ''' The four Consider flags are independent Booleans; any combination, including none, can
        ''' be stored.
        ''' </summary>
        Public Property ConsiderR1 As Boolean
        Public Property ConsiderR2 As Boolean
        Public Property ConsiderR3 As Boolean
        Public Property ConsiderR4 As Boolean
        Public Property DefaultsUsed As Boolean
        Public Property SingleZoneCultural As Boolean
        Public Property SingleZoneService As Boolean
        ''' <summary>
        ''' TotalPersons is a case-level count held apart from the zones. SR1Zone has no person
        ''' count of its own, and nothing here checks one against the other.
        ''' </summary>
        Public Property TotalPersons As Integer
        ''' <summary>
        ''' Shield and Ks1 sit on the case, while each SR1Zone has its own Shield and Ks2.
        ''' </summary>
        Public Property Shield As Integer
        Public Property Ks1 As Double
        ''' <summary>
        ''' Environment, Protection and the three lists are created with the object, so none of them
        ''' is Nothing on a new instance.
        ''' </summary>
        Public Property Environment As New SR1Environment
        Public Property Protection As New SR1Protection
        Public Property Structures As New List(Of SR1Structure)
        Public Property Lines As New List(Of SR1Line)
        Public Property Zones As New List(Of SR1Zone)
    End Class

    Public Class SR1Environment
        ''' <summary>Legacy flash density index: below 10 in steps of 0.01, from 10 in steps of 0.1.</summary>
        Public Property FlashDensity As Integer
        ''' <summary>
        ''' Rho is a Double, while the other environment values are Integer table indexes.
        ''' </summary>
        Public Property Rho As Double
        Public Property TableA1b As Integer
        Public Property TableA4 As Integer
    End Class

    Public Class SR1Protection
        Public Property TableB2 As Integer
    End Class

    ''' <summary>
    ''' Holds the same Identification, Shape and four dimensions as SRStructure, plus TableA1a. It
    ''' has no Cd or LocationRelativeToSurroundings of its own.
    ''' </summary>
    Public Class SR1Structure
        Public Property Identification As String
        Public Property Shape As Integer
        Public Property Dimension1 As Double
        Public Property Dimension2 As Double
        Public Property Dimension3 As Double
        Public Property Dimension4 As Double
        Public Property TableA1a As Integer
    End Class

    Public Class SR1Line
        Public Property Identification As String
        ''' <summary>Legacy remote structure number: 0 none, 1 the first structure.</summary>
        Public Property RemoteStructure As Integer
        ''' <summary>
        ''' Hc and Lc are the only Double line values; every other line value is an Integer table
        ''' index.
        ''' </summary>
        Public Property Hc As Double
        Public Property Lc As Double
        Public Property TableA1c As Integer
        Public Property TableA2 As Integer
        Public Property TableA3 As Integer
        Public Property TableB3 As Integer
        Public Property TableB3b As Integer
        Public Property TableB5 As Integer
        Public Property TableB6 As Integer
        Public Property TableB7 As Integer
    End Class

    ''' <summary>
    ''' Its Lt1, Lf1 to Lf3, Lo1, Lo2 and Ks2 share names with SRZone members, while PAb to PAe and
    ''' the TableC indexes have no SRZone member of the same name.
    ''' </summary>
    Public Class SR1Zone
        Public Property Identification As String
        Public Property Location As Integer
        Public Property Lt1 As Double
        Public Property Lf1 As Double
        Public Property Lf2 As Double
        Public Property Lf3 As Double
        Public Property Lo1 As Double
        Public Property Lo2 As Double
        Public Property PAb As Double
        Public Property PAc As Double
        Public Property PAd As Double
        Public Property PAe As Double
        Public Property Shield As Integer
        Public Property Ks2 As Double
        Public Property TableC1a As Integer
        Public Property TableC1b As Integer
        Public Property TableC1c As Integer
        Public Property TableC2 As Integer
        Public Property TableC3 As Integer
        Public Property TableC4 As Integer
        Public Property TableC5a As Integer
        Public Property TableC5b As Integer
        Public Property TableC6a As Integer
        Public Property TableC6b As Integer
        Public Property TableC6c As Integer
        Public Property TableC7a As Integer
        Public Property TableC7b As Integer
        Public Property TableC7c As Integer
        ''' <summary>
        ''' Uses the same SRLoss type as SRZone's LOSS0 to LOSS6. Each one is created with the zone,
        ''' so none is Nothing on a new instance.
        ''' </summary>
        Public Property LOSS0 As New SRLoss
        Public Property LOSS1 As New SRLoss
        Public Property LOSS2 As New SRLoss
        Public Property LOSS3 As New SRLoss
        Public Property LOSS4 As New SRLoss
        Public Property LOSS5 As New SRLoss
        Public Property LOSS6 As New SRLoss
    End Class

End Namespace
