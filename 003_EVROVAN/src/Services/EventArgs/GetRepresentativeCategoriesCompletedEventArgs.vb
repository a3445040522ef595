' Has no members of its own, so it carries only what GetCategoriesCompletedEventArgs carries.
Namespace Services.EventArgs
    Public Class GetRepresentativeCategoriesCompletedEventArgs
        Inherits GetCategoriesCompletedEventArgs
    End Class
End Namespace
