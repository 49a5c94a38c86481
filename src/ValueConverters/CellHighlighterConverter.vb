' Picks a background colour for a WPF DataGrid cell from the numeric value it shows and the risk
' label in its row's first column. That value is compared against the tolerable limits on the
' details view model, which it reaches through the row's owning table. Non-cell input, non-numeric
' or zero values, R4 and unrecognised labels, and any exception all fall back to the system
' workspace colour.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Globalization
Imports StrikeRisk.Modules.Core.Helpers
Imports StrikeRisk.Modules.Core.ViewModels

Namespace ValueConverters

    Public Class CellHighlighterConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                If TypeOf value Is DataGridCell Then
                    Dim Cell = DirectCast(value, DataGridCell)
                    ' The column's sort member path doubles as the data column name, so it must
                    ' match a column of the row for the lookup below to succeed.
                    Dim CellColumn = Cell.Column.SortMemberPath
                    ' DataContext is read late-bound, and its Row must be a DetailsDataRow in a
                    ' DetailsDataTable; otherwise the cast throws and the catch returns the
                    ' fallback colour.
                    Dim Row = DirectCast(Cell.DataContext.Row, DetailsDataRow)
                    Dim DetailsViewModel = DirectCast(Row.Table, DetailsDataTable).DetailsViewModel
                    If IsNumeric(Row(CellColumn)) Then
                        ' Zero is shown in the neutral colour rather than as tolerable.
                        If Row(CellColumn) = 0 Then Return SystemColors.AppWorkspaceColor
                        ' Labels are matched as exact text, so a label that differs in any
                        ' character falls through to the fallback return. If R1Tolerable were
                        ' 1E-5, a cell of 1E-6 or exactly 1E-5 gets TolerableRiskColour, and 2E-5
                        ' gets ExcessiveRiskColour.
                        Select Case Row(0)
                            Case "R1 - Risk of loss of human life"
                                If Row(CellColumn) <= DetailsViewModel.R1Tolerable Then Return DetailsViewModel.TolerableRiskColour
                                Return DetailsViewModel.ExcessiveRiskColour
                            Case "R2 - Risk of loss of service to the public"
                                If Row(CellColumn) <= DetailsViewModel.R2Tolerable Then Return DetailsViewModel.TolerableRiskColour
                                Return DetailsViewModel.ExcessiveRiskColour
                            Case "R3 - Risk of loss of cultural heritage"
                                If Row(CellColumn) <= DetailsViewModel.R3Tolerable Then Return DetailsViewModel.TolerableRiskColour
                                Return DetailsViewModel.ExcessiveRiskColour
                            Case "R4 - Risk of loss of economic value"
                                ' R4 is never compared against a limit.
                                Return SystemColors.AppWorkspaceColor
                        End Select
                    Else
                        Return SystemColors.AppWorkspaceColor
                    End If
                End If
                Return SystemColors.AppWorkspaceColor
            Catch ex As Exception
                Return SystemColors.AppWorkspaceColor
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' The converter works one way only, so a two-way binding that writes back would hit
            ' this exception.
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
