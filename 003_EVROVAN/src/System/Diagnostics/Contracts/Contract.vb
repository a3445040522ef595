Imports EVROVAN
Namespace Global.System.Diagnostics.Contracts
    ''' <summary>
    ''' The project's own stand-in for Code Contracts: a false condition throws TException, made
    ''' with the user supplied string as its message argument.
    ''' </summary>
    Friend NotInheritable Class Contract

        Public Shared Sub Requires(Of TException As Exception)(ByVal condition As Boolean, ByVal userSuppliedString As String, Optional ByVal sourceText As String = Nothing)
            If Not condition Then Throw CType(Activator.CreateInstance(GetType(TException), userSuppliedString), TException)
        End Sub

    End Class
End Namespace
