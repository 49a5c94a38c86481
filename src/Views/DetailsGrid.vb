Imports System.Windows
Imports System.Windows.Controls
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' The details table. The view model builds and fills its table on another thread and then
    ''' raises ValuesUpdated; the grid then reads the table again, so that its columns (one per
    ''' zone), rows (one set per line) and cell colours follow the selected case.
    ''' </summary>
    Public Class DetailsGrid
        Inherits DataGrid

        Private _DetailsViewModel As IDetailsViewModel

        Public Sub New()
            AddHandler DataContextChanged, AddressOf OnDataContextChanged
        End Sub

        Private Sub OnDataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            If _DetailsViewModel IsNot Nothing Then RemoveHandler _DetailsViewModel.ValuesUpdated, AddressOf ShowValues
            _DetailsViewModel = TryCast(e.NewValue, IDetailsViewModel)
            If _DetailsViewModel IsNot Nothing Then AddHandler _DetailsViewModel.ValuesUpdated, AddressOf ShowValues
            ShowValues()
        End Sub

        Private Sub ShowValues()
            ItemsSource = Nothing
            If _DetailsViewModel IsNot Nothing AndAlso _DetailsViewModel.DetailsDataTable IsNot Nothing Then
                ItemsSource = _DetailsViewModel.DetailsDataTable.DefaultView
            End If
        End Sub

    End Class

End Namespace
