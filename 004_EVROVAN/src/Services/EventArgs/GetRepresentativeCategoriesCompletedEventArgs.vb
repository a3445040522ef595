Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetRepresentativeCategoriesCompleted event.
''' </summary>
Public Class GetRepresentativeCategoriesCompletedEventArgs
    Inherits GetCategoriesCompletedEventArgs

End Class
End Namespace
