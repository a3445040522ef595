' Completion data for fetching categories, adding the returned Category sequence to the base
' result.
Imports EVROVAN.Entities

Namespace Services.EventArgs

    Public Class GetCategoriesCompletedEventArgs
        Inherits BaseCompletedEventArgs

        Public Property Categories As IEnumerable(Of Category)
    End Class

End Namespace
