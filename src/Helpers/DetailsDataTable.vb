' A DataTable whose rows are DetailsDataRow objects and which keeps a reference to the
' DetailsViewModel it was built for. The parameterless constructor leaves that reference Nothing.
Imports StrikeRisk.Modules.Core.ViewModels

Namespace Helpers

    Public Class DetailsDataTable : Inherits DataTable

        Private ReadOnly _DetailsViewModel As DetailsViewModel

        Public Sub New()
        End Sub

        Public Sub New(viewModel As DetailsViewModel)
            _DetailsViewModel = viewModel
        End Sub

        Protected Overrides Function GetRowType() As Type
            Return GetType(DetailsDataRow)
        End Function

        ''' <summary>
        ''' This pairs with GetRowType, and together they make NewRow and row loading produce
        ''' DetailsDataRow objects.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New DetailsDataRow(builder)
        End Function

        Public ReadOnly Property DetailsViewModel As DetailsViewModel
            Get
                Return _DetailsViewModel
            End Get
        End Property
    End Class
End Namespace
