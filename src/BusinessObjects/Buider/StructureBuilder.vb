Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    Public Interface IStructureBuilder
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function withIdentification(Identification As String) As IStructureBuilder
        Function build() As SRStructure
    End Interface

    Public Class StructureBuilder
        Implements IStructureBuilder

        Private _SRStructure As SRStructure

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' Only creates a new structure with the defaults of New SRStructure. Unlike the line,
        ''' section and zone builders, nothing else is preset.
        ''' </summary>
        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements IStructureBuilder.Reset
            _SRStructure = New SRStructure()
        End Sub

        ''' <summary>
        ''' Changes the structure held since the last Reset and returns this builder so that calls
        ''' chain.
        ''' </summary>
        Public Function withIdentification(Identification As String) As IStructureBuilder Implements IStructureBuilder.withIdentification
            _SRStructure.Identification = Identification
            Return Me
        End Function

        ''' <summary>
        ''' Returns that same instance, so two builds without Reset yield one object; call Reset
        ''' before building the next structure.
        ''' </summary>
        Public Function build() As SRStructure Implements IStructureBuilder.build
            Return _SRStructure
        End Function

    End Class
End Namespace
