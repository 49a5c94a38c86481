' Stand-in for the Prism library, Prism.Regions (not served by any registry here): own code
' written from what the callers in src/ use, not taken from the library.
Namespace Prism.Regions

    ''' <summary>
    ''' Values handed to the navigation target, read by key (Nothing for a key not given).
    ''' </summary>
    Public Class NavigationParameters
        Private ReadOnly _Values As New Dictionary(Of String, Object)

        Public Sub Add(key As String, value As Object)
            _Values.Add(key, value)
        End Sub

        Default Public ReadOnly Property Item(key As String) As Object
            Get
                Dim value As Object = Nothing
                _Values.TryGetValue(key, value)
                Return value
            End Get
        End Property
    End Class

    Public Class NavigationContext
        Private ReadOnly _Parameters As NavigationParameters

        Public Sub New(parameters As NavigationParameters)
            _Parameters = parameters
        End Sub

        Public ReadOnly Property Parameters As NavigationParameters
            Get
                Return _Parameters
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The outcome given to the navigation callback: True when the target became active, False when
    ''' the current view refused to leave or navigation failed.
    ''' </summary>
    Public Class NavigationResult
        Private ReadOnly _Result As Boolean?

        Public Sub New(result As Boolean)
            _Result = result
        End Sub

        Public ReadOnly Property Result As Boolean?
            Get
                Return _Result
            End Get
        End Property
    End Class

    Public Interface INavigationAware
        ''' <summary>True when this existing view is to be reused for the navigation.</summary>
        Function IsNavigationTarget(navigationContext As NavigationContext) As Boolean
        Sub OnNavigatedTo(navigationContext As NavigationContext)
        Sub OnNavigatedFrom(navigationContext As NavigationContext)
    End Interface

    Public Interface IConfirmNavigationRequest
        Inherits INavigationAware
        ''' <summary>Asked before the view is left; navigation goes on only if the callback gets True.</summary>
        Sub ConfirmNavigationRequest(navigationContext As NavigationContext, continuationCallback As Action(Of Boolean))
    End Interface

    Public Interface IRegionMemberLifetime
        ''' <summary>False: the view is removed from its region once it is no longer active.</summary>
        ReadOnly Property KeepAlive As Boolean
    End Interface

End Namespace
