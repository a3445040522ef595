' Packages a named request together with its arguments. The private constructor means instances
' come only from Create, which checks through Contract.Requires that the name is neither Nothing
' nor empty.
Imports System.Collections.Generic
Imports System.Diagnostics.Contracts

Namespace Services.Implementations.XmlRpc

    <Serializable()> _
    Friend Class RequestContainer

        Private Sub New()
        End Sub

        Public Property RequestName As String
        Public Property RequestData As IEnumerable(Of Object)


        Public Shared Function Create(name As String, ParamArray args As Object()) As RequestContainer

            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(name), "Name must be not null1")

            ' The ParamArray array is stored directly as RequestData, so a call with no extra
            ' arguments gives an empty array.
            Return New RequestContainer() With {.RequestName = name, .RequestData = args}

        End Function

    End Class

End Namespace
