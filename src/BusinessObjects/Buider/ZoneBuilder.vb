Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    ''' <summary>
    ''' Builds a zone inside the structure, occupied all year.
    ''' </summary>
    Public Interface IZoneBuilder
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function withIdentification(Identification As String) As IZoneBuilder
        Function build() As SRZone
    End Interface

    Public Class ZoneBuilder
        Implements IZoneBuilder

        Private _SRZone As SRZone

        Public Sub New()
            Reset()
        End Sub

        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements IZoneBuilder.Reset
            ' Starts a new zone preset for full occupancy: 8760 hours a year (24 × 365), 7 days a
            ' week, 24 hours a day and 52 weeks a year.
            _SRZone = New SRZone()
            _SRZone.HoursPresentPerYear = 8760
            _SRZone.DaysPresentPerWeek = 7
            _SRZone.HoursPresentPerDay = 24
            _SRZone.WeeksPresentPerYear = 52
        End Sub

        ''' <summary>
        ''' Only the identification is set here. For part-time use, change the presence values on
        ''' the built zone.
        ''' </summary>
        Public Function withIdentification(Identification As String) As IZoneBuilder Implements IZoneBuilder.withIdentification
            _SRZone.Identification = Identification
            Return Me
        End Function

        ''' <summary>
        ''' Returns the held zone itself; call Reset before building another.
        ''' </summary>
        Public Function build() As SRZone Implements IZoneBuilder.build
            Return _SRZone
        End Function

    End Class
End Namespace
