' Declares no members, so it holds exactly what GetCategoriesCompletedEventArgs holds.
Namespace Services.EventArgs
    Public Class GetConceptualCategoriesCompletedEventArgs
        Inherits GetCategoriesCompletedEventArgs
    End Class
End Namespace
