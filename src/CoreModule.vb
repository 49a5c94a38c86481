Imports Unity
Imports Unity.Lifetime
Imports Unity.Resolution
Imports Prism.Regions
Imports StrikeRisk.BusinessObjects.Buider
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.BusinessObjects.Serialization
Imports StrikeRisk.DAL
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.Localisation
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.Factories
Imports StrikeRisk.Modules.Core.Services
Imports StrikeRisk.Modules.Core.ViewModels

''' <summary>
''' Registers the Core module with the container (Prism's IModule shape). The IEventAggregator and
''' the IRegionManager are expected to be registered already.
''' </summary>
Public Class CoreModule

    ''' <summary>
    ''' Set once in the constructor; every registration here and every lambda in RegisterRegions
    ''' uses this same container.
    ''' </summary>
    Private ReadOnly _Container As IUnityContainer

    Public Sub New(Container As IUnityContainer)
        _Container = Container
    End Sub

    ''' <summary>
    ''' The order matters: the calculator service resolved below needs the factory that
    ''' RegisterServices adds, and regions come last so that every view model their lambdas resolve
    ''' is already registered.
    ''' </summary>
    Public Sub Initialize()
        RegisterServices()
        RegisterFactories()
        RegisterViewModels()

        ' The models reach the calculators through this shared property.
        SRProject.RiskCalculatorService = _Container.Resolve(Of IRiskCalculatorService)()

        RegisterRegions()
    End Sub

    ''' <summary>
    ''' A singleton is created on first resolve and then shared by every consumer, including those
    ''' resolved in a case's child container.
    ''' </summary>
    Private Sub RegisterServices()
        _Container.RegisterSingleton(Of IGlobalCommands, GlobalCommands)()
        _Container.RegisterSingleton(Of IUndoService, UndoService)()
        _Container.RegisterSingleton(Of IResourceManagerService, ResourceManagerService)()
        _Container.RegisterSingleton(Of Interfaces.ISettingsService, SettingsService)()
        _Container.RegisterSingleton(Of IMRUService, MRUService)()
        _Container.RegisterSingleton(Of IMessageBoxService, MessageBoxService)()
        _Container.RegisterSingleton(Of IOpenFileDialogService, OpenFileDialogService)()
        _Container.RegisterSingleton(Of ISaveFileDialogService, SaveFileDialogService)()
        _Container.RegisterSingleton(Of ILicenseService2, LicenseService2)()
        ' Only one repository exists for the program: its constructor parses the embedded tables
        ' once, and the single instance keeps each SRTable's rows the same objects for every view
        ' that lists or selects them.
        _Container.RegisterSingleton(Of ISRDataRepository, Global.StrikeRisk.DAL.Services.SRDataRepository)()
        _Container.RegisterSingleton(Of IProjectXmlSerializer, ProjectXmlSerializer)()
        ' These two read legacy .srp projects and their case files into objects the caller already
        ' holds, and they keep no state between calls.
        _Container.RegisterSingleton(Of ISR1ProjectXmlSerializer, SR1ProjectXmlSerializer)()
        _Container.RegisterSingleton(Of ISR1CaseXmlSerializer, SR1CaseXmlSerializer)()

        ' One calculator per standard a project can carry; the array index is the SR_STANDARD value
        ' (0 BS_EN_STD, 1 EN_62305_2).
        _Container.RegisterFactory(Of IRiskCalculatorService)(
            Function(c) New RiskCalculatorService({c.Resolve(Of RiskCalculator0)(), c.Resolve(Of RiskCalculator0)()}),
            New ContainerControlledLifetimeManager())
    End Sub

    ''' <summary>
    ''' Builders are transient: RegisterType without a lifetime manager gives a new instance on each
    ''' resolve, so no builder instance is reused from one resolve to the next.
    ''' </summary>
    Private Sub RegisterFactories()
        _Container.RegisterType(Of IProjectBuilder, ProjectBuilder)()
        _Container.RegisterType(Of ICaseBuilder, CaseBuilder)()
        _Container.RegisterType(Of IStructureBuilder, StructureBuilder)()
        _Container.RegisterType(Of ILineBuilder, LineBuilder)()
        _Container.RegisterType(Of IZoneBuilder, ZoneBuilder)()
        _Container.RegisterType(Of ILineSectionBuilder, LineSectionBuilder)()
        ' Unlike the builders above, the model factory is one instance for the whole program.
        _Container.RegisterSingleton(Of IModelFactory, ModelFactory)()

        ' Transient, so that each factory holds the container it is resolved in: inside a case that
        ' is the case's child container, and its view models share that case's section view models.
        _Container.RegisterType(Of ICaseViewModelFactory, CaseViewModelFactory)()
        _Container.RegisterType(Of IStructureViewModelFactory, StructureViewModelFactory)()
        _Container.RegisterType(Of ILineViewModelFactory, LineViewModelFactory)()
        _Container.RegisterType(Of ILineSectionViewModelFactory, LineSectionViewModelFactory)()
        _Container.RegisterType(Of IZoneViewModelFactory, ZoneViewModelFactory)()
        _Container.RegisterType(Of IProtectionZoneViewModelFactory, ProtectionZoneViewModelFactory)()
        _Container.RegisterType(Of IMRUViewModelFactory, MRUViewModelFactory)()
        _Container.RegisterType(Of ISampleViewModelFactory, SampleViewModelFactory)()
    End Sub

    Private Sub RegisterViewModels()
        ' Its constructor registers the global commands, so there is only one.
        _Container.RegisterSingleton(Of ICoreViewModel, CoreViewModel)()

        ' These are transient, so each resolve, including each call of a RegisterRegions lambda,
        ' gives a fresh view model.
        _Container.RegisterType(Of IHomeViewModel, HomeViewModel)()
        _Container.RegisterType(Of ITemplatesViewModel, TemplatesViewModel)()
        _Container.RegisterType(Of IRecentDocumentsViewModel, RecentDocumentsViewModel)()
        _Container.RegisterType(Of IMRUViewModel, MRUViewModel)()
        _Container.RegisterType(Of ISampleViewModel, SampleViewModel)()
        _Container.RegisterType(Of IProjectViewModel, ProjectViewModel)()
        _Container.RegisterType(Of ISummaryViewModel, SummaryViewModel)()
        _Container.RegisterType(Of IDetailsViewModel, DetailsViewModel)()
        _Container.RegisterType(Of IInfoViewModel, InfoViewModel)()

        ' A case resolves in its own child container (CaseViewModelFactory); its section view models
        ' are single within that container.
        _Container.RegisterType(Of ICaseViewModel, CaseViewModel)()
        ' HierarchicalLifetimeManager keeps one instance per container that resolves it, so two
        ' cases, each in its own child container, never share a GeneralViewModel or any of the
        ' section view models that follow.
        _Container.RegisterType(Of IGeneralViewModel, GeneralViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of IEnvironmentViewModel, EnvironmentViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of IStructuresViewModel, StructuresViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of ILinesViewModel, LinesViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of IZonesViewModel, ZonesViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of IProtectionViewModel, ProtectionViewModel)(New HierarchicalLifetimeManager())
        _Container.RegisterType(Of IFinancialViewModel, FinancialViewModel)(New HierarchicalLifetimeManager())
        ' These are transient, so each resolve gives a new view model and each structure, line,
        ' line section, zone or protection zone gets its own.
        _Container.RegisterType(Of IStructureViewModel, StructureViewModel)()
        _Container.RegisterType(Of ILineViewModel, LineViewModel)()
        _Container.RegisterType(Of ILineSectionViewModel, LineSectionViewModel)()
        _Container.RegisterType(Of IZoneViewModel, ZoneViewModel)()
        _Container.RegisterType(Of IProtectionZoneViewModel, ProtectionZoneViewModel)()
    End Sub

    ''' <summary>
    ''' The navigation targets, and the views that the region hosts create when they fill their
    ''' region (a region's context is set first).
    ''' </summary>
    Private Sub RegisterRegions()
        ' The region manager must already be in the container; Unity cannot build an interface on
        ' its own, so this resolve fails otherwise.
        Dim regionManager = _Container.Resolve(Of IRegionManager)()
        ' Only lambdas are registered, so nothing is resolved here; because these view models are
        ' transient, each call of a lambda makes a new one.
        regionManager.RegisterNavigationTarget("HomeView", Function() _Container.Resolve(Of IHomeViewModel)())
        regionManager.RegisterNavigationTarget("ProjectView", Function() _Container.Resolve(Of IProjectViewModel)())
        regionManager.RegisterViewWithRegion("SummaryRegion", Function() _Container.Resolve(Of ISummaryViewModel)())
        regionManager.RegisterViewWithRegion("DetailsRegion", Function() _Container.Resolve(Of IDetailsViewModel)())
        regionManager.RegisterViewWithRegion("RecentDocumentsRegion", Function() _Container.Resolve(Of IRecentDocumentsViewModel)())
        regionManager.RegisterViewWithRegion("TemplatesRegion", Function() _Container.Resolve(Of ITemplatesViewModel)())
        ' The InfoRegion context is read inside the lambda, when the view model is made, not now.
        ' It is passed to the constructor parameter named SRProject, so the region must exist and
        ' have its context set before it fills. ParameterOverride matches by name, so renaming
        ' that InfoViewModel constructor parameter would drop the override.
        regionManager.RegisterViewWithRegion("InfoRegion", Function() _Container.Resolve(Of IInfoViewModel)(New ParameterOverride("SRProject", regionManager.Regions("InfoRegion").Context)))
    End Sub

End Class
