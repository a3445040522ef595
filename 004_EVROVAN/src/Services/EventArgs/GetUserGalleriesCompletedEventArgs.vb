Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetUserGalleriesCompleted event
''' </summary>
Public Class GetUserGalleriesCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Galleries is an IEnumerable; this type promises no ordering or count.
    ''' </summary>
    Public Property Galleries As IEnumerable(Of Gallery)


End Class
End Namespace
