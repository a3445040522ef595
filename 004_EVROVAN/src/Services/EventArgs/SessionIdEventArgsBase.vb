Namespace Services.EventArgs
''' <summary>
''' Defines the base class for all session id related event arguments.
''' </summary>
Public MustInherit Class SessionIdEventArgsBase
    Inherits BaseCompletedEventArgs

#Region "Properties"

    ''' <summary>
    ''' Overridable, so a derived argument class can change how the session id is stored or read.
    ''' </summary>
    Public Overridable Property SessionId As String

#End Region

End Class
End Namespace
