Namespace Services.EventArgs
''' <summary>
''' Defines the base class for the event arguments for all methods that have completed events.
''' </summary>
Public Class BaseCompletedEventArgs
    Inherits System.EventArgs

    Public Property Result As Boolean
    ''' <summary>
    ''' The brackets escape Error, a Visual Basic keyword, in both the property name and the type
    ''' name.
    ''' </summary>
    Public Property [Error] As [Error]
    Public Property UserState As Object

End Class
End Namespace
