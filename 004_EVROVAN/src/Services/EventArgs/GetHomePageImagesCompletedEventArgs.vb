Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetHomePageImagesCompleted event.
''' </summary>
Public Class GetHomePageImagesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Images As IEnumerable(Of HomeImage)
    Public Property LanguageId As Integer

End Class
End Namespace
