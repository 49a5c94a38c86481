Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    ''' <summary>
    ''' Builds a case: its name and its structures (the first is the primary one), lines and zones.
    ''' </summary>
    Public Interface ICaseBuilder
        ''' <summary>
        ''' Reset discards the held case and starts a new one, so later calls never change a case
        ''' already returned by build. The standard given is kept on the case for use while it
        ''' belongs to no project.
        ''' </summary>
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function withCaseName(CaseName As String) As ICaseBuilder
        Function withStructure(SRStructure As SRStructure) As ICaseBuilder
        Function withLine(Line As SRLine) As ICaseBuilder
        Function withZone(Zone As SRZone) As ICaseBuilder
        Function build() As SRCase
    End Interface

    Public Class CaseBuilder
        Implements ICaseBuilder

        Private _SRCase As SRCase

        Public Sub New()
            Reset()
        End Sub

        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements ICaseBuilder.Reset
            ' The defaults set here differ from a bare New SRCase: ConsiderR1 True, FlashDensity 1
            ' and Rho 500, instead of False, 0 and 0.
            _SRCase = New SRCase()
            _SRCase._Standard = Standard
            _SRCase.ConsiderR1 = True
            _SRCase.FlashDensity = 1
            _SRCase.Rho = 500
        End Sub

        Public Function withCaseName(CaseName As String) As ICaseBuilder Implements ICaseBuilder.withCaseName
            _SRCase.CaseName = CaseName
            Return Me
        End Function

        ''' <summary>
        ''' Structures keep their call order. The first one added becomes the primary, because the
        ''' case's PrimaryStructureIndex starts at 0 and appending never shifts it.
        ''' </summary>
        Public Function withStructure(SRStructure As SRStructure) As ICaseBuilder Implements ICaseBuilder.withStructure
            _SRCase.Structures.Add(SRStructure)
            Return Me
        End Function

        Public Function withLine(Line As SRLine) As ICaseBuilder Implements ICaseBuilder.withLine
            _SRCase.Lines.Add(Line)
            Return Me
        End Function

        Public Function withZone(Zone As SRZone) As ICaseBuilder Implements ICaseBuilder.withZone
            _SRCase.Zones.Add(Zone)
            Return Me
        End Function

        ''' <summary>
        ''' Returns the held instance itself. Calling build again without Reset gives the same
        ''' object, and any further with calls change it.
        ''' </summary>
        Public Function build() As SRCase Implements ICaseBuilder.build
            Return _SRCase
        End Function

    End Class
End Namespace
