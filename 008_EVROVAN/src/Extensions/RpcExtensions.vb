' Declares module-level helpers that each take an XML-RPC struct, a key and a fallback value,
' typed as generic T, Double, nullable Double or DateTime, with two overloads that also take a
' format provider. Every function states its preconditions through Code Contracts: the struct must
' not be Nothing, and the key must be neither Nothing nor empty. Where a format provider is taken,
' it must not be Nothing either. The functions share no state and need no order of calls.
Imports CookComputing.XmlRpc
Imports System.Reflection
Imports EVROVAN.Exceptions
Imports System.Diagnostics.Contracts

Namespace Extensions
    Module RpcExtensions

        ''' <summary>
        ''' T is inferred from the [default] argument, which no contract checks, so Nothing is
        ''' accepted as the fallback for reference types.
        ''' </summary>
        Public Function GetValueOrDefault(Of T)(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As T) As T
            ' The contract names NullReferenceException, not ArgumentNullException, as the
            ' exception type for a missing struct, so callers catching argument exceptions will
            ' not see this case.
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            ' String.IsNullOrEmpty rejects both Nothing and an empty string, so either kind of key
            ' fails this check.
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")
        End Function

        ''' <summary>
        ''' Takes the same two preconditions as the generic form; the Double fallback is a value
        ''' type and cannot be Nothing.
        ''' </summary>
        Public Function GetDouble(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As Double) As Double
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")

        End Function

        ''' <summary>
        ''' Contracts are listed in the order struct, key, provider, so with several bad arguments
        ''' the struct check is the first one stated.
        ''' </summary>
        Public Function GetDouble(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As Double, _
                                                ByVal formatProvider As IFormatProvider) As Double
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")
            ' This check exists only in the overloads that take an IFormatProvider.
            Contract.Requires(Of ArgumentException)(formatProvider IsNot Nothing,
                                                    "formatProvider must be not null")
        End Function

        ''' <summary>
        ''' The fallback is a nullable Double, so Nothing is a valid [default] here and is not
        ''' checked.
        ''' </summary>
        Public Function GetNullableDouble(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As Double?) As Double?
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")

        End Function

        ''' <summary>
        ''' Same three preconditions as the provider overload of GetDouble, with a nullable
        ''' fallback.
        ''' </summary>
        Public Function GetNullableDouble(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As Double?, _
                                                ByVal formatProvider As IFormatProvider) As Double?
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")
            Contract.Requires(Of ArgumentException)(formatProvider IsNot Nothing,
                                                    "formatProvider must be not null")
        End Function

        ''' <summary>
        ''' Only the struct and key are constrained; any DateTime, including its default value, is
        ''' accepted as the fallback.
        ''' </summary>
        Public Function GetDateTime(ByVal xmlStruct As CookComputing.XmlRpc.XmlRpcStruct, _
                                                 ByVal key As String, _
                                                 ByVal [default] As DateTime) As DateTime
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, _
                                                         "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key),
                                                    "key must be not null")
        End Function

    End Module
End Namespace
