' Stand-in for the Prism library, Prism.Regions (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Namespace Prism.Regions

    ''' <summary>
    ''' Holds the regions by name and navigates them. The start code tells it what to create:
    ''' RegisterNavigationTarget(name, factory) for the names navigation asks for, and
    ''' RegisterViewWithRegion(regionName, factory) for the views FillRegion puts in a region.
    ''' </summary>
    Public Interface IRegionManager
        ReadOnly Property Regions As RegionCollection
        ''' <summary>A new region manager with its own regions, sharing the registrations.</summary>
        Function CreateRegionManager() As IRegionManager
        Sub RequestNavigate(regionName As String, source As String, Optional navigationCallback As Action(Of NavigationResult) = Nothing, Optional navigationParameters As NavigationParameters = Nothing)
        Sub RequestNavigate(regionName As String, source As Uri, Optional navigationCallback As Action(Of NavigationResult) = Nothing, Optional navigationParameters As NavigationParameters = Nothing)
        Sub RegisterNavigationTarget(name As String, createTarget As Func(Of Object))
        Sub RegisterViewWithRegion(regionName As String, createView As Func(Of Object))
        ''' <summary>
        ''' Sets the region's Context and, if the region holds no view yet, creates the views
        ''' registered for it (after the context is set, so they can read it) and activates them.
        ''' </summary>
        Function FillRegion(regionName As String, Optional context As Object = Nothing) As Region
    End Interface

    Public Class RegionManager
        Implements IRegionManager

        Private ReadOnly _Regions As RegionCollection
        Private ReadOnly _NavigationTargets As Dictionary(Of String, Func(Of Object))
        Private ReadOnly _RegionViews As Dictionary(Of String, List(Of Func(Of Object)))

        Public Sub New()
            Me.New(New Dictionary(Of String, Func(Of Object)), New Dictionary(Of String, List(Of Func(Of Object))))
        End Sub

        Private Sub New(navigationTargets As Dictionary(Of String, Func(Of Object)), regionViews As Dictionary(Of String, List(Of Func(Of Object))))
            _NavigationTargets = navigationTargets
            _RegionViews = regionViews
            _Regions = New RegionCollection(Me)
        End Sub

        Public ReadOnly Property Regions As RegionCollection Implements IRegionManager.Regions
            Get
                Return _Regions
            End Get
        End Property

        Public Function CreateRegionManager() As IRegionManager Implements IRegionManager.CreateRegionManager
            Return New RegionManager(_NavigationTargets, _RegionViews)
        End Function

        Public Sub RequestNavigate(regionName As String, source As String, Optional navigationCallback As Action(Of NavigationResult) = Nothing, Optional navigationParameters As NavigationParameters = Nothing) Implements IRegionManager.RequestNavigate
            _Regions(regionName).RequestNavigate(source, navigationCallback, navigationParameters)
        End Sub

        Public Sub RequestNavigate(regionName As String, source As Uri, Optional navigationCallback As Action(Of NavigationResult) = Nothing, Optional navigationParameters As NavigationParameters = Nothing) Implements IRegionManager.RequestNavigate
            RequestNavigate(regionName, source.OriginalString, navigationCallback, navigationParameters)
        End Sub

        Public Sub RegisterNavigationTarget(name As String, createTarget As Func(Of Object)) Implements IRegionManager.RegisterNavigationTarget
            _NavigationTargets(name) = createTarget
        End Sub

        Public Sub RegisterViewWithRegion(regionName As String, createView As Func(Of Object)) Implements IRegionManager.RegisterViewWithRegion
            If Not _RegionViews.ContainsKey(regionName) Then _RegionViews.Add(regionName, New List(Of Func(Of Object)))
            _RegionViews(regionName).Add(createView)
        End Sub

        Public Function FillRegion(regionName As String, Optional context As Object = Nothing) As Region Implements IRegionManager.FillRegion
            Dim region As Region = _Regions(regionName)
            region.Context = context
            If Not region.Views.Any() AndAlso _RegionViews.ContainsKey(regionName) Then
                For Each createView In _RegionViews(regionName)
                    region.Activate(createView())
                Next
            End If
            Return region
        End Function

        Friend Function CreateNavigationTarget(name As String) As Object
            Return _NavigationTargets(name)()
        End Function

    End Class

    ''' <summary>
    ''' The regions of one region manager by name. A region is created the first time its name is used.
    ''' </summary>
    Public Class RegionCollection
        Private ReadOnly _RegionManager As RegionManager
        Private ReadOnly _Regions As New Dictionary(Of String, Region)

        Friend Sub New(regionManager As RegionManager)
            _RegionManager = regionManager
        End Sub

        Default Public ReadOnly Property Item(regionName As String) As Region
            Get
                If Not _Regions.ContainsKey(regionName) Then _Regions.Add(regionName, New Region(_RegionManager))
                Return _Regions(regionName)
            End Get
        End Property

        Public Function Remove(regionName As String) As Boolean
            Return _Regions.Remove(regionName)
        End Function
    End Class

End Namespace
