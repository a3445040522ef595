Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetMediaCompCompleted event.
''' </summary>
Public Class GetMediaCompCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' MediaId stays with the Image so a handler can match the result to its request.
    ''' </summary>
    Public Property MediaId As Integer
    Public Property Image As Image

End Class
End Namespace
