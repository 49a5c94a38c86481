Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Global.StrikeRisk.BusinessObjects.Buider
    Public Interface IProjectBuilder
        Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2)
        Function [With]([Case] As SRCase) As IProjectBuilder
        Function build() As SRProject
    End Interface

    Public Class ProjectBuilder
        Implements IProjectBuilder

        Private _SRProject As SRProject

        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' The standard is stored on the project. An SRCase whose SRProject is this project takes
        ''' its Standard, and with it its calculator, from here.
        ''' </summary>
        Public Sub Reset(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) Implements IProjectBuilder.Reset
            _SRProject = New SRProject()
            _SRProject.Standard = Standard
        End Sub

        ''' <summary>
        ''' Cases are appended in call order. UnprotectedCaseIndex values refer to these positions,
        ''' so the order of With calls matters.
        ''' </summary>
        Public Function [With]([Case] As SRCase) As IProjectBuilder Implements IProjectBuilder.[With]
            _SRProject.Cases.Add([Case])
            Return Me
        End Function

        ''' <summary>
        ''' Returns the held project, not a copy.
        ''' </summary>
        Public Function build() As SRProject Implements IProjectBuilder.build
            Return _SRProject
        End Function

    End Class
End Namespace
