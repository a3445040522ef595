Imports EVROVAN
Namespace Global.System.Diagnostics.Contracts
    ''' <summary>
    ''' The body is empty, so a false condition neither throws TException nor has any other effect.
    ''' </summary>
    Friend NotInheritable Class Contract

        Public Shared Sub Requires(Of TException)(ByVal condition As Boolean, ByVal userSuppliedString As String, ByVal sourceText As String)
        End Sub

    End Class
End Namespace
