' Row class that DetailsDataTable creates for its rows; it adds no members to DataRow.
Namespace Helpers
    Public Class DetailsDataRow : Inherits DataRow

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

    End Class
End Namespace
