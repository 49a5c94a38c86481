Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    ''' <summary>
    ''' Builds a line section: aerial, 1000 m long and 6 m high unless changed.
    ''' </summary>
    Public Interface ILineSectionBuilder
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function withIdentification(Identification As String) As ILineSectionBuilder
        Function build() As SRLineSection
    End Interface

    Public Class LineSectionBuilder
        Implements ILineSectionBuilder

        Private _SRLineSection As SRLineSection

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' Starts a new section with LengthOfLine 1000 and HeightOfLine 6; every other value is
        ''' what New SRLineSection gives. LineBuilder.build relies on these values for its default
        ''' section.
        ''' </summary>
        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements ILineSectionBuilder.Reset
            _SRLineSection = New SRLineSection()
            _SRLineSection.LengthOfLine = 1000
            _SRLineSection.HeightOfLine = 6
        End Sub

        ''' <summary>
        ''' Only the identification can be set here. Length and height stay at the Reset values
        ''' unless they are changed on the built object.
        ''' </summary>
        Public Function withIdentification(Identification As String) As ILineSectionBuilder Implements ILineSectionBuilder.withIdentification
            _SRLineSection.Identification = Identification
            Return Me
        End Function

        ''' <summary>
        ''' Returns the held instance, so repeated builds without Reset give one shared section.
        ''' </summary>
        Public Function build() As SRLineSection Implements ILineSectionBuilder.build
            Return _SRLineSection
        End Function

    End Class
End Namespace
