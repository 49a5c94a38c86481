' Contract for creating the business model objects: each Create method returns a new SRProject,
' SRStructure, SRLine, SRZone, SRCase or SRLineSection for a given standard. Callers also get a
' builder object for each of those six model kinds.
Imports StrikeRisk.BusinessObjects.Buider
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Resources.Enums

Namespace Factories
Public Interface IModelFactory
	''' <summary>
	''' There is one builder property for each model kind, and they pair one for one with the six
	''' Create methods below.
	''' </summary>
	ReadOnly Property ProjectBuilder() As IProjectBuilder
	ReadOnly Property CaseBuilder() As ICaseBuilder
	ReadOnly Property StructureBuilder As IStructureBuilder
	ReadOnly Property LineBuilder As ILineBuilder
	ReadOnly Property ZoneBuilder As IZoneBuilder
	ReadOnly Property LineSectionBuilder As ILineSectionBuilder
	''' <summary>
	''' Every Create method takes the standard as an optional argument that defaults to
	''' SR_STANDARD.EN_62305_2, as ModelFactory declares.
	''' </summary>
	Function CreateProject(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRProject
	Function CreateStructure(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRStructure
	Function CreateLine(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRLine
	Function CreateZone(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRZone
	Function CreateCase(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRCase
	Function CreateLineSection(ByVal Optional Standard As SR_STANDARD = SR_STANDARD.EN_62305_2) As SRLineSection
End Interface
End Namespace
