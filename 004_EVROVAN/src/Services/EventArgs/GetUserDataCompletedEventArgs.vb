Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetUserDataCompleted event
''' </summary>
Public Class GetUserDataCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' SessionId comes from SessionIdEventArgsBase; this class adds only UserData.
    ''' </summary>
    Public Property UserData As UserData


End Class
End Namespace
