Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetMediaCompFromMediaUrlCompleted event.
''' </summary>
Public Class GetMediaCompFromMediaUrlCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Url As String
    ''' <summary>
    ''' The parentheses after ImageArray only mark a parameterless property; the type is still a
    ''' single Byte array.
    ''' </summary>
    Public Property ImageArray() As Byte()
End Class
End Namespace
