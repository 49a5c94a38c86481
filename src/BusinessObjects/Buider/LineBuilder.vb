Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    ''' <summary>
    ''' Builds a line with its sections; a line built without one gets a default section.
    ''' </summary>
    Public Interface ILineBuilder
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function withIdentification(Identification As String) As ILineBuilder
        Function withSection(Section As SRLineSection) As ILineBuilder
        Function build() As SRLine
    End Interface

    Public Class LineBuilder
        Implements ILineBuilder

        Private _SRLine As SRLine

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' Starts a new line with PSPDe and PSPDc at 1 and no sections. A line already built is no
        ''' longer touched.
        ''' </summary>
        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements ILineBuilder.Reset
            _SRLine = New SRLine()
            _SRLine.PSPDe = 1
            _SRLine.PSPDc = 1
        End Sub

        Public Function withIdentification(Identification As String) As ILineBuilder Implements ILineBuilder.withIdentification
            _SRLine.Identification = Identification
            Return Me
        End Function

        ''' <summary>
        ''' Sections are kept in call order. Adding any section means build will not add its default
        ''' one.
        ''' </summary>
        Public Function withSection(Section As SRLineSection) As ILineBuilder Implements ILineBuilder.withSection
            _SRLine.LineSections.Add(Section)
            Return Me
        End Function

        Public Function build() As SRLine Implements ILineBuilder.build
            ' An empty line gets one section from a fresh LineSectionBuilder, 1000 long and 6
            ' high. The count is then 1, so a second build adds nothing and returns the same line.
            If _SRLine.LineSections.Count = 0 Then _SRLine.LineSections.Add(New LineSectionBuilder().build())
            Return _SRLine
        End Function

    End Class
End Namespace
