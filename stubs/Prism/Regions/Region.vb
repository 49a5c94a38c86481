' Stand-in for the Prism library, Prism.Regions (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Imports System.ComponentModel

Namespace Prism.Regions

    ''' <summary>
    ''' A named place that holds views (here the view models themselves) and shows one of them,
    ''' ActiveView. Context is the data the region's views start from. Activating a view deactivates
    ''' the one before it (IActiveAware) and removes that one when its KeepAlive is False.
    ''' </summary>
    Public Class Region
        Implements INotifyPropertyChanged

        Private ReadOnly _RegionManager As RegionManager
        Private ReadOnly _Views As New List(Of Object)
        Private ReadOnly _ViewNames As New Dictionary(Of Object, String)
        Private _ActiveView As Object

        Friend Sub New(regionManager As RegionManager)
            _RegionManager = regionManager
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Context As Object

        Public ReadOnly Property Views As IEnumerable(Of Object)
            Get
                Return _Views.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property ActiveView As Object
            Get
                Return _ActiveView
            End Get
        End Property

        ''' <summary>
        ''' Adds a view; navigation reuses it for the given name.
        ''' </summary>
        Public Sub Add(view As Object, Optional viewName As String = Nothing)
            If _Views.Contains(view) Then Return
            _Views.Add(view)
            _ViewNames(view) = viewName
        End Sub

        Public Sub Activate(view As Object)
            Add(view)
            Dim previous As Object = _ActiveView
            If previous Is view Then Return
            _ActiveView = view
            If previous IsNot Nothing Then
                SetIsActive(previous, False)
                Dim lifetime = TryCast(previous, IRegionMemberLifetime)
                If lifetime IsNot Nothing AndAlso Not lifetime.KeepAlive Then
                    _Views.Remove(previous)
                    _ViewNames.Remove(previous)
                End If
            End If
            SetIsActive(view, True)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ActiveView)))
        End Sub

        ''' <summary>
        ''' Asks the active view (ConfirmNavigationRequest) and stops if it refuses; otherwise calls its
        ''' OnNavigatedFrom, reuses a view added under the target name whose IsNavigationTarget says so
        ''' or creates the target registered under that name, calls its OnNavigatedTo, then activates it
        ''' (so a target activates what OnNavigatedTo built) and gives the outcome to the callback.
        ''' </summary>
        Public Sub RequestNavigate(target As String, Optional navigationCallback As Action(Of NavigationResult) = Nothing, Optional navigationParameters As NavigationParameters = Nothing)
            Dim context As New NavigationContext(If(navigationParameters, New NavigationParameters()))
            Dim reported As Boolean = False
            Dim report = Sub(result As NavigationResult)
                             reported = True
                             navigationCallback?.Invoke(result)
                         End Sub
            Try
                Dim confirm = TryCast(_ActiveView, IConfirmNavigationRequest)
                If confirm Is Nothing Then
                    Navigate(target, context, report)
                Else
                    confirm.ConfirmNavigationRequest(context, Sub(canNavigate)
                                                                  If canNavigate Then
                                                                      Navigate(target, context, report)
                                                                  Else
                                                                      report(New NavigationResult(False))
                                                                  End If
                                                              End Sub)
                End If
            Catch ex As Exception When Not reported
                report(New NavigationResult(False))
            End Try
        End Sub

        Private Sub Navigate(target As String, context As NavigationContext, report As Action(Of NavigationResult))
            Dim result As NavigationResult
            Try
                TryCast(_ActiveView, INavigationAware)?.OnNavigatedFrom(context)
                Dim view As Object = _Views.FirstOrDefault(Function(candidate) _ViewNames(candidate) = target AndAlso
                                                               (TypeOf candidate IsNot INavigationAware OrElse
                                                                DirectCast(candidate, INavigationAware).IsNavigationTarget(context)))
                If view Is Nothing Then
                    view = _RegionManager.CreateNavigationTarget(target)
                    Add(view, target)
                End If
                TryCast(view, INavigationAware)?.OnNavigatedTo(context)
                Activate(view)
                result = New NavigationResult(True)
            Catch ex As Exception
                result = New NavigationResult(False)
            End Try
            report(result)
        End Sub

        Private Shared Sub SetIsActive(view As Object, value As Boolean)
            Dim activeAware = TryCast(view, IActiveAware)
            If activeAware IsNot Nothing Then activeAware.IsActive = value
        End Sub

    End Class

End Namespace
