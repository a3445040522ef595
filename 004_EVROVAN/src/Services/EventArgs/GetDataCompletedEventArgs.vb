Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetDataCompleted event.
''' </summary>
Public Class GetDataCompletedEventArgs
    Inherits BaseCompletedEventArgs

    ''' <summary>
    ''' The property and its type share the name TelrolinData; Visual Basic resolves the type from
    ''' context.
    ''' </summary>
    Public Property TelrolinData As TelrolinData

End Class
End Namespace
