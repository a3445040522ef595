' Abstract base that adds an Overridable SessionId string, so subclasses may replace its
' accessors.
Namespace Services.EventArgs
    Public MustInherit Class SessionIdEventArgsBase
        Inherits BaseCompletedEventArgs
        Public Overridable Property SessionId() As String
    End Class
End Namespace
