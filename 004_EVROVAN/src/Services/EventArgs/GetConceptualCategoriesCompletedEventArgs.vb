Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetConceptualCategoriesCompleted event.
''' </summary>
Public Class GetConceptualCategoriesCompletedEventArgs
    Inherits GetCategoriesCompletedEventArgs

End Class
End Namespace
