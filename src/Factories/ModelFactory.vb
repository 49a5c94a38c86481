' Creates new project model objects filled with defaults that depend on the chosen standard. Each
' Create method resets the matching builder for that standard, builds, then runs the
' ProjectCleaner routine so that table-derived coefficients are filled from the data repository.
' Higher levels compose lower ones, so a project gets one case holding one primary structure, one
' line with one section, and one zone. The builders are single shared instances, so each Create
' call wipes any partial build left in the builders it uses.
Imports StrikeRisk.Resources
Imports StrikeRisk.Resources.Enums
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.BusinessObjects.Buider
Imports StrikeRisk.Modules.Core.Helpers
Imports StrikeRisk.DAL

Namespace Factories
    Public Class ModelFactory
        Implements IModelFactory

        ''' <summary>
        ''' Builders keep state between calls, so they are reset here before each use. The
        ''' properties at the end of the class expose these same instances.
        ''' </summary>
        Private ReadOnly _ProjectBuilder As IProjectBuilder
        Private ReadOnly _CaseBuilder As ICaseBuilder
        Private ReadOnly _StructureBuilder As IStructureBuilder
        Private ReadOnly _LineBuilder As ILineBuilder
        Private ReadOnly _ZoneBuilder As IZoneBuilder
        Private ReadOnly _LineSectionBuilder As ILineSectionBuilder
        Private ReadOnly _ResourceManagerService As IResourceManagerService
        Private ReadOnly _SRDataRepository As ISRDataRepository

        Public Sub New(ProjectBuilder As IProjectBuilder, CaseBuilder As ICaseBuilder, StructureBuilder As IStructureBuilder, LineBuilder As ILineBuilder, ZoneBuilder As IZoneBuilder, LineSectionBuilder As ILineSectionBuilder, ResourceManagerService As IResourceManagerService, SRDataRepository As ISRDataRepository)
            _ProjectBuilder = ProjectBuilder
            _CaseBuilder = CaseBuilder
            _StructureBuilder = StructureBuilder
            _LineBuilder = LineBuilder
            _ZoneBuilder = ZoneBuilder
            _LineSectionBuilder = LineSectionBuilder
            _ResourceManagerService = ResourceManagerService
            _SRDataRepository = SRDataRepository
        End Sub

        ''' <summary>
        ''' The project builder is reset before BuildOriginalCase runs. That helper resets only the
        ''' case, structure, line, line-section and zone builders, so the project builder's chain is
        ''' not disturbed.
        ''' </summary>
        Public Function CreateProject(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRProject Implements IModelFactory.CreateProject
            _ProjectBuilder.Reset(Standard)
            Dim p = _ProjectBuilder.with(BuildOriginalCase(Standard)).build

            ' This cleans the whole project again, so the line and zone already cleaned inside
            ' CreateLine and CreateZone are cleaned a second time. The structure is cleaned here
            ' for the first time.
            ProjectCleaner.CleanProject(_SRDataRepository, p, Standard)

            Return p
        End Function

        Public Function CreateCase(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRCase Implements IModelFactory.CreateCase
            _CaseBuilder.Reset(Standard)

            ' The case name is the literal #Case, not a resource string. BuildPrimaryStructure
            ' does not clean the structure, so CleanCase below covers it.
            Dim c = _CaseBuilder.withCaseName("#Case") _
                                    .withStructure(BuildPrimaryStructure(Standard)) _
                                    .withLine(CreateLine(Standard)) _
                                    .withZone(CreateZone(Standard)) _
                                    .build()

            ProjectCleaner.CleanCase(_SRDataRepository, c, Standard)

            Return c
        End Function

        Public Function CreateStructure(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRStructure Implements IModelFactory.CreateStructure
            _StructureBuilder.Reset(Standard)
            Dim s = _StructureBuilder.build

            ProjectCleaner.CleanStructure(_SRDataRepository, s, Standard)
            ' Cd is overwritten here with row 0 of the same table, whatever that row's
            ' UserSpecified flag says. For example, if LocationRelativeToSurroundings is 2,
            ' cleaning copies row 2 and this line then replaces it with row 0's value. This lookup
            ' has no error handling, so a Nothing table or an empty row list throws out of
            ' CreateStructure.
            s.Cd = _SRDataRepository.GetSRTable(Standard, "LocationRelativeToSurroundings").SRTableRows(0).Value
            Return s
        End Function

        Public Function CreateLine(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRLine Implements IModelFactory.CreateLine
            _LineBuilder.Reset(Standard)
            Dim line = _LineBuilder.withSection(CreateLineSection(Standard)).build

            ' Any exception from cleaning is discarded, so the built line is still returned even
            ' if some defaults were not applied.
            Try
                ProjectCleaner.CleanLine(_SRDataRepository, line, Standard)
            Catch ex As Exception
            End Try

            Return line
        End Function

        Public Function CreateZone(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRZone Implements IModelFactory.CreateZone
            _ZoneBuilder.Reset(Standard)
            Dim z = _ZoneBuilder.build

            ProjectCleaner.CleanZone(_SRDataRepository, z, Standard)
            Return z
        End Function

        Public Function CreateLineSection(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRLineSection Implements IModelFactory.CreateLineSection
            _LineSectionBuilder.Reset(Standard)
            Dim ls = _LineSectionBuilder.build

            ProjectCleaner.CleanLineSection(_SRDataRepository, ls, Standard)
            Return ls
        End Function

        ''' <summary>
        ''' Builds a fixed case with two structures, two lines and two zones, plus three line
        ''' sections split two and one across the lines. Nothing is cleaned. Builders are reset
        ''' between items so that each build starts from fresh state.
        ''' </summary>
        Private Function CreateTestProject(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRProject
            _CaseBuilder.Reset()
            _ProjectBuilder.Reset()
            _StructureBuilder.Reset()
            _LineBuilder.Reset()
            _ZoneBuilder.Reset()

            Dim struc1 = _StructureBuilder.withIdentification("#S1").build
            _StructureBuilder.Reset()
            Dim struc2 = _StructureBuilder.withIdentification("#S2").build()

            Dim lineSec1 = _LineSectionBuilder.withIdentification("#LS1").build()
            _LineSectionBuilder.Reset()
            Dim lineSec2 = _LineSectionBuilder.withIdentification("#LS2").build()
            _LineSectionBuilder.Reset()
            Dim lineSec3 = _LineSectionBuilder.withIdentification("#LS3").build()

            Dim line1 = _LineBuilder.withIdentification("#L1").withSection(lineSec1).withSection(lineSec2).build()
            _LineBuilder.Reset()
            Dim line2 = _LineBuilder.withIdentification("#L2").withSection(lineSec3).build

            Dim zone1 = _ZoneBuilder.withIdentification("#Z1").build()
            _ZoneBuilder.Reset()
            Dim zone2 = _ZoneBuilder.withIdentification("#Z2").build()

            Dim [case] = _CaseBuilder.withCaseName("#Original Case").withStructure(struc1).withStructure(struc2).withLine(line1).withLine(line2).withZone(zone1).withZone(zone2).build()
            Return _ProjectBuilder.with([case]).build
        End Function

        Private Function BuildPrimaryStructure(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRStructure
            _StructureBuilder.Reset(Standard)
            Return _StructureBuilder.withIdentification(_ResourceManagerService.GetResourceString("CoreStrings", "ModelFactory_PrimaryStructure")).build()
        End Function

        Private Function BuildOriginalCase(Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRCase
            _CaseBuilder.Reset(Standard)

            ' The nested helper calls reset only the structure, line, line-section and zone
            ' builders, never the case builder, so the case chain started after Reset keeps its
            ' state. A CreateCase call inside this chain would reset it midway.
            Return _CaseBuilder.withCaseName(_ResourceManagerService.GetResourceString("CoreStrings", "ModelFactory_OriginalCase")).withStructure(BuildPrimaryStructure(Standard)).withLine(CreateLine(Standard)).withZone(CreateZone(Standard)).build()
        End Function

        ''' <summary>
        ''' These return the same builder instances the factory resets, so a caller driving one
        ''' directly loses its partial build if any Create method runs before it calls build.
        ''' </summary>
        Public ReadOnly Property CaseBuilder As BusinessObjects.Buider.ICaseBuilder Implements IModelFactory.CaseBuilder
            Get
                Return _CaseBuilder
            End Get
        End Property

        Public ReadOnly Property LineBuilder As BusinessObjects.Buider.ILineBuilder Implements IModelFactory.LineBuilder
            Get
                Return _LineBuilder
            End Get
        End Property

        Public ReadOnly Property LineSectionBuilder As ILineSectionBuilder Implements IModelFactory.LineSectionBuilder
            Get
                Return _LineSectionBuilder
            End Get
        End Property

        Public ReadOnly Property ProjectBuilder As IProjectBuilder Implements IModelFactory.ProjectBuilder
            Get
                Return _ProjectBuilder
            End Get
        End Property

        Public ReadOnly Property StructureBuilder As IStructureBuilder Implements IModelFactory.StructureBuilder
            Get
                Return _StructureBuilder
            End Get
        End Property

        Public ReadOnly Property ZoneBuilder As IZoneBuilder Implements IModelFactory.ZoneBuilder
            Get
                Return _ZoneBuilder
            End Get
        End Property
    End Class

End Namespace
