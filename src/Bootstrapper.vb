Imports Unity
Imports Prism.Events
Imports Prism.Regions
Imports StrikeRisk.Infrastructure.Commands
Imports StrikeRisk.Infrastructure.Services
Imports StrikeRisk.Modules.Core.ViewModels

''' <summary>
''' Composes the program without any window: creates the container, the event aggregator and the
''' region manager, initialises the Core module, creates the CoreViewModel (which registers the
''' global commands) and navigates the ApplicationRegion to the home view. The WPF App shows the
''' shell over it; tests use it as it is and may supply their own dialog and message box answers.
''' </summary>
Public Class Bootstrapper

    Private ReadOnly _Container As IUnityContainer = New UnityContainer()
    Private ReadOnly _EventAggregator As IEventAggregator = New EventAggregator()
    Private ReadOnly _RegionManager As IRegionManager = New RegionManager()
    Private ReadOnly _MessageBoxService As IMessageBoxService
    Private ReadOnly _OpenFileDialogService As IOpenFileDialogService
    Private ReadOnly _SaveFileDialogService As ISaveFileDialogService
    Private _CoreViewModel As ICoreViewModel

    ''' <summary>
    ''' A service given here replaces the module's.
    ''' </summary>
    Public Sub New(Optional MessageBoxService As IMessageBoxService = Nothing,
                   Optional OpenFileDialogService As IOpenFileDialogService = Nothing,
                   Optional SaveFileDialogService As ISaveFileDialogService = Nothing)
        _MessageBoxService = MessageBoxService
        _OpenFileDialogService = OpenFileDialogService
        _SaveFileDialogService = SaveFileDialogService
    End Sub

    Public Sub Run()
        _Container.RegisterInstance(Of IEventAggregator)(_EventAggregator)
        _Container.RegisterInstance(Of IRegionManager)(_RegionManager)

        Dim coreModule As New CoreModule(_Container)
        coreModule.Initialize()

        If _MessageBoxService IsNot Nothing Then _Container.RegisterInstance(Of IMessageBoxService)(_MessageBoxService)
        If _OpenFileDialogService IsNot Nothing Then _Container.RegisterInstance(Of IOpenFileDialogService)(_OpenFileDialogService)
        If _SaveFileDialogService IsNot Nothing Then _Container.RegisterInstance(Of ISaveFileDialogService)(_SaveFileDialogService)

        _CoreViewModel = _Container.Resolve(Of ICoreViewModel)()

        _RegionManager.RequestNavigate("ApplicationRegion", "HomeView")
    End Sub

    Public ReadOnly Property Container As IUnityContainer
        Get
            Return _Container
        End Get
    End Property

    Public ReadOnly Property EventAggregator As IEventAggregator
        Get
            Return _EventAggregator
        End Get
    End Property

    Public ReadOnly Property RegionManager As IRegionManager
        Get
            Return _RegionManager
        End Get
    End Property

    Public ReadOnly Property CoreViewModel As ICoreViewModel
        Get
            Return _CoreViewModel
        End Get
    End Property

    Public ReadOnly Property GlobalCommands As IGlobalCommands
        Get
            Return _Container.Resolve(Of IGlobalCommands)()
        End Get
    End Property

End Class
