' Declares no members, so it carries only what BaseCompletedEventArgs supplies.
Namespace Services.EventArgs
    Public Class TestCompletedEventArgs
        Inherits BaseCompletedEventArgs
    End Class
End Namespace
