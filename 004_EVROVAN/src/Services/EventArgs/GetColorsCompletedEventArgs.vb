Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetColorsCompleted event.
''' </summary>
Public Class GetColorsCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Colors As IEnumerable(Of Color)

    ''' <summary>
    ''' Nullable: Nothing stands for no parent color id.
    ''' </summary>
    Public Property ColorParentId As Integer?

End Class
End Namespace
