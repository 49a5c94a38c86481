Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Prism.Regions

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' Hosts the region named RegionName of the region manager inherited through the attached
    ''' RegionManager property and shows the region's active view, a view model that the implicit
    ''' DataTemplates render. When loaded, and again when its data context changes, it fills the
    ''' region with RegionContext as the region's Context, so the views registered for the region are
    ''' created from that context.
    ''' </summary>
    Public Class RegionHost
        Inherits ContentControl

        Public Shared ReadOnly RegionManagerProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("RegionManager", GetType(IRegionManager), GetType(RegionHost),
                                                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        Public Shared ReadOnly RegionNameProperty As DependencyProperty =
            DependencyProperty.Register("RegionName", GetType(String), GetType(RegionHost))

        Public Shared ReadOnly RegionContextProperty As DependencyProperty =
            DependencyProperty.Register("RegionContext", GetType(Object), GetType(RegionHost),
                                        New PropertyMetadata(Nothing, AddressOf OnRegionContextChanged))

        Private _Region As Region

        Public Sub New()
            AddHandler Loaded, Sub() FillRegion()
            AddHandler Unloaded, Sub() ShowRegion(Nothing)
            ' A template reused for another view model keeps this host loaded; the region is filled
            ' again once the new context has reached the bindings.
            AddHandler DataContextChanged, Sub() Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(AddressOf FillRegion))
        End Sub

        Public Shared Function GetRegionManager(element As DependencyObject) As IRegionManager
            Return CType(element.GetValue(RegionManagerProperty), IRegionManager)
        End Function

        Public Shared Sub SetRegionManager(element As DependencyObject, value As IRegionManager)
            element.SetValue(RegionManagerProperty, value)
        End Sub

        Public Property RegionName As String
            Get
                Return CStr(GetValue(RegionNameProperty))
            End Get
            Set(value As String)
                SetValue(RegionNameProperty, value)
            End Set
        End Property

        Public Property RegionContext As Object
            Get
                Return GetValue(RegionContextProperty)
            End Get
            Set(value As Object)
                SetValue(RegionContextProperty, value)
            End Set
        End Property

        Private Sub FillRegion()
            Dim regionManager As IRegionManager = GetRegionManager(Me)
            If Not IsLoaded OrElse regionManager Is Nothing OrElse String.IsNullOrEmpty(RegionName) Then Return
            ShowRegion(regionManager.FillRegion(RegionName, RegionContext))
        End Sub

        Private Sub ShowRegion(region As Region)
            If _Region IsNot Nothing Then RemoveHandler _Region.PropertyChanged, AddressOf Region_PropertyChanged
            _Region = region
            If _Region IsNot Nothing Then AddHandler _Region.PropertyChanged, AddressOf Region_PropertyChanged
            Content = If(_Region Is Nothing, Nothing, _Region.ActiveView)
        End Sub

        Private Sub Region_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = NameOf(Region.ActiveView) Then Content = _Region.ActiveView
        End Sub

        Private Shared Sub OnRegionContextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim host As RegionHost = CType(d, RegionHost)
            If host._Region IsNot Nothing Then host._Region.Context = e.NewValue
        End Sub

    End Class

End Namespace
