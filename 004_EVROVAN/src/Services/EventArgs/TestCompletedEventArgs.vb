Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the TestCompleted event
''' </summary>
Public Class TestCompletedEventArgs
    Inherits BaseCompletedEventArgs

End Class
End Namespace
