' Backs the start page with two lists and two commands. The first list shows the recently used
' files; it is rebuilt as a new collection whenever the MRU service raises MRUListChanged. The
' second lists the sample project files found in a "Samples" folder under the application's
' startup path. The commands pass a chosen file to the core view model, which opens it either as a
' project or as a sample. Because KeepAlive is True, Prism keeps the view model in its region when
' the view is navigated away from, so it stays subscribed to the MRU service.
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Infrastructure.Services
Imports Prism
Imports StrikeRisk.Modules.Core.Factories
Imports Prism.Regions
Imports System.Collections.ObjectModel
Imports Prism.Commands
Imports System.IO
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Linq.Expressions

Namespace ViewModels

    Public Class RecentDocumentsViewModel
        Inherits ViewModelBase
        Implements IRecentDocumentsViewModel
        Implements IRegionMemberLifetime

        Private ReadOnly _MRUService As IMRUService
        Private ReadOnly _MRUViewModelFactory As IMRUViewModelFactory
        Private ReadOnly _sampleViewModelFactory As ISampleViewModelFactory
        Private ReadOnly _CoreViewModel As ICoreViewModel
        Private _MRUViewModels As ObservableCollection(Of IMRUViewModel)
        ''' <summary>
        ''' Both commands take the file path as their parameter, and their can-execute checks always
        ''' return True.
        ''' </summary>
        Private ReadOnly _OpenProjectCommand As New DelegateCommand(Of String)(AddressOf OpenProjectCommandDelegate, AddressOf CanOpenProjectCommandDelegate)
        Private ReadOnly _SampleProjectCommand As New DelegateCommand(Of String)(AddressOf SampleProjectCommandDelegate, AddressOf CanSampleProjectCommandDelegate)

        Private _SampleViewModels As ObservableCollection(Of ISampleViewModel)

        Public ReadOnly Property KeepAlive As Boolean Implements IRegionMemberLifetime.KeepAlive
            Get
                Return True
            End Get
        End Property

        Sub New(MRUService As IMRUService, MRUViewModelFactory As IMRUViewModelFactory, CoreViewModel As ICoreViewModel, sampleViewModelFactory As ISampleViewModelFactory)

            _MRUService = MRUService
            _MRUViewModelFactory = MRUViewModelFactory
            _CoreViewModel = CoreViewModel
            _sampleViewModelFactory = sampleViewModelFactory
            ' The list is built once directly, before subscribing, so the view has entries before
            ' any change event arrives.
            MRUListChanged()
            AddHandler _MRUService.MRUListChanged, AddressOf MRUListChanged
            InitaliseSampleViewModels()

        End Sub

        Public ReadOnly Property MRUViewModels As ObservableCollection(Of IMRUViewModel) Implements IRecentDocumentsViewModel.MRUViewModels
            Get
                Return _MRUViewModels
            End Get
        End Property

        Public ReadOnly Property SampleViewModels As ObservableCollection(Of ISampleViewModel)
            Get
                Return _SampleViewModels
            End Get
        End Property

        Public ReadOnly Property OpenProjectCommand As ICommand Implements IRecentDocumentsViewModel.OpenProjectCommand
            Get
                Return _OpenProjectCommand
            End Get
        End Property

        Public ReadOnly Property SampleProjectCommand As ICommand Implements IRecentDocumentsViewModel.SampleProjectCommand
            Get
                Return _SampleProjectCommand
            End Get
        End Property

        Private Sub OpenProjectCommandDelegate(fileToOpen As String)

            ' With no path, the core view model's parameterless TryOpenProject is called instead.
            If fileToOpen Is Nothing Then
                _CoreViewModel.TryOpenProject()
            Else
                _CoreViewModel.TryOpenProject(fileToOpen)
            End If

        End Sub

        Private Function CanOpenProjectCommandDelegate() As Boolean

            Return True

        End Function

        Private Sub SampleProjectCommandDelegate(fileToOpen As String)

            ' A sample command without a path does nothing.
            If Not fileToOpen Is Nothing Then
                _CoreViewModel.TrySampleProject(fileToOpen)
            End If

        End Sub

        Private Function CanSampleProjectCommandDelegate() As Boolean

            Return True

        End Function

        Private Sub MRUListChanged()
            Try
                ' A new collection replaces the old one rather than being cleared. Raising
                ' MRUViewModels makes bindings pick up the new instance. A failure part way leaves
                ' a partly filled list, and no event is raised for it.
                _MRUViewModels = New ObservableCollection(Of IMRUViewModel)
                For Each fileName In _MRUService.MRUList
                    _MRUViewModels.Add(_MRUViewModelFactory.CreateMRUViewModel(fileName))
                Next
                RaisePropertyChanged(Function() MRUViewModels)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub InitaliseSampleViewModels()
            Try
                ' Set up the ViewModels
                _SampleViewModels = New ObservableCollection(Of ISampleViewModel)()
                ' Samples are found relative to the executable's folder, not the current working
                ' directory.
                Dim SamplesPath As String = Path.Combine(Application.StartupPath, "Samples")

                Dim directoryInfo As DirectoryInfo = New DirectoryInfo(SamplesPath)
                Dim sampleFile As FileInfo = Nothing

                ' If the folder does not exist, GetFiles throws; the exception is caught and the
                ' sample list stays empty, and no change event is raised.
                For Each sampleFile In directoryInfo.GetFiles("*.SRPX")
                    _SampleViewModels.Add(_sampleViewModelFactory.CreateSampleViewModel(sampleFile.FullName))
                Next

                RaisePropertyChanged(Function() SampleViewModels)
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Namespace
