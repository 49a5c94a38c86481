Imports System.Windows
Imports Prism.Interactivity.InteractionRequest
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' The loss-calculator popup. An element whose attached Request property is bound to a zone's
    ''' ShowCalculatorRequest shows each raised CalculatorViewModel in a modal window (content
    ''' Views/CalculatorView.xaml), hands it that window as HostWindow and calls the request's
    ''' callback when the window closes.
    ''' </summary>
    Public NotInheritable Class CalculatorPopup

        Public Shared ReadOnly RequestProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Request", GetType(InteractionRequest(Of CalculatorViewModel)), GetType(CalculatorPopup),
                                                New PropertyMetadata(Nothing, AddressOf OnRequestChanged))

        Private Sub New()
        End Sub

        Public Shared Function GetRequest(element As DependencyObject) As InteractionRequest(Of CalculatorViewModel)
            Return CType(element.GetValue(RequestProperty), InteractionRequest(Of CalculatorViewModel))
        End Function

        Public Shared Sub SetRequest(element As DependencyObject, value As InteractionRequest(Of CalculatorViewModel))
            element.SetValue(RequestProperty, value)
        End Sub

        Private Shared Sub OnRequestChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim oldRequest = CType(e.OldValue, InteractionRequest(Of CalculatorViewModel))
            Dim newRequest = CType(e.NewValue, InteractionRequest(Of CalculatorViewModel))
            If oldRequest IsNot Nothing Then RemoveHandler oldRequest.Raised, AddressOf OnRaised
            If newRequest IsNot Nothing Then AddHandler newRequest.Raised, AddressOf OnRaised
        End Sub

        Private Shared Sub OnRaised(sender As Object, e As InteractionRequestedEventArgs)
            Dim calculator = TryCast(e.Context, CalculatorViewModel)
            ' Several elements may be bound to the same request; the first one shows the window.
            If calculator Is Nothing OrElse calculator.HostWindow IsNot Nothing Then Return
            Dim popup As New Window With {
                .Title = calculator.Title,
                .SizeToContent = SizeToContent.WidthAndHeight,
                .WindowStartupLocation = WindowStartupLocation.CenterOwner,
                .DataContext = calculator,
                .Content = Application.LoadComponent(New Uri("/StrikeRiskModulesCore;component/Views/CalculatorView.xaml", UriKind.Relative))}
            Dim owner As Window = Application.Current?.MainWindow
            If owner IsNot Nothing AndAlso owner IsNot popup AndAlso owner.IsLoaded Then popup.Owner = owner
            calculator.HostWindow = popup
            AddHandler popup.Closed, Sub() e.Callback.Invoke()
            popup.ShowDialog()
        End Sub

    End Class

End Namespace
