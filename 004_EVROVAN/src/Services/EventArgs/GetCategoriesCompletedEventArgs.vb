Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetCategoriesCompleted event.
''' </summary>
Public Class GetCategoriesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Categories As IEnumerable(Of Category)
    Public Property LanguageId As Integer
    ''' <summary>
    ''' Nullable, so Nothing means no parent id. The conceptual and representative category
    ''' arguments inherit this.
    ''' </summary>
    Public Property CategoryParentId As Integer?

End Class
End Namespace
