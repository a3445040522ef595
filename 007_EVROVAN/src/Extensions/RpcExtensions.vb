' Reads typed values out of an XmlRpcStruct, usually the result of an XML-RPC call, and falls back
' to a caller-supplied default when the key is absent. Every method is an independent extension on
' XmlRpcStruct. They share no state and need no call order. Each one first uses Contract.Requires
' to reject a null struct or a null or empty key before any lookup. The overloads that take an
' IFormatProvider also reject a null provider.
Imports System.Diagnostics.Contracts
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq

Imports CookComputing.XmlRpc
Imports AutoMapper

Namespace Extensions
    Module RpcExtensions

        ''' <summary>
        ''' Converts the stored object to T with CType. Any exception thrown by that conversion is
        ''' caught and the default is returned, so a value of the wrong type never reaches the
        ''' caller as an error.
        ''' </summary>
        <Extension()>
        Public Function GetValueOrDefault(Of T)(ByVal xmlStruct As XmlRpcStruct, _
                                                ByVal key As String, _
                                                ByVal [default] As T) As T
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) Then
                Try
                    result = CType(xmlStruct(key), T)
                Catch ex As Exception
                    result = [default]
                End Try
            Else
                result = [default]
            End If

            Return result
        End Function

        <Extension()>
        Public Function GetDouble(ByVal xmlStruct As XmlRpcStruct, _
                                  ByVal key As String, _
                                  ByVal [default] As Double) As Double
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) Then
                If xmlStruct(key) IsNot Nothing Then
                    result = Convert.ToDouble(xmlStruct(key))
                Else
                    result = [default]
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' The provider fixes how string values are parsed. For example, with
        ''' CultureInfo.InvariantCulture, "2.5" reads as 2.5 regardless of the thread culture.
        ''' </summary>
        <Extension()>
        Public Function GetDouble(ByVal xmlStruct As XmlRpcStruct, _
                                  ByVal key As String, _
                                  ByVal [default] As Double, _
                                  ByVal formatProvider As IFormatProvider) As Double
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")
            Contract.Requires(Of ArgumentException)(formatProvider IsNot Nothing, "formatProvider must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) Then
                If xmlStruct(key) IsNot Nothing Then
                    result = Convert.ToDouble(xmlStruct(key), formatProvider)
                Else
                    result = [default]
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Works the same as GetDouble, but the default may be Nothing. Passing Nothing lets a
        ''' caller tell a missing or empty key apart from a stored zero. The result is Nothing only
        ''' when the default is Nothing and no value was read.
        ''' </summary>
        <Extension()>
        Public Function GetNullableDouble(ByVal xmlStruct As XmlRpcStruct, _
                                          ByVal key As String, _
                                          ByVal [default] As Double?) As Double?
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) Then
                If xmlStruct(key) IsNot Nothing Then
                    result = Convert.ToDouble(xmlStruct(key))
                Else
                    result = [default]
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Culture-controlled variant of GetNullableDouble. Parsing follows the given provider, as
        ''' in the matching GetDouble overload.
        ''' </summary>
        <Extension()>
        Public Function GetNullableDouble(ByVal xmlStruct As XmlRpcStruct, _
                                          ByVal key As String, _
                                          ByVal [default] As Double?, _
                                          ByVal formatProvider As IFormatProvider) As Double?
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")
            Contract.Requires(Of ArgumentException)(formatProvider IsNot Nothing, "formatProvider must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) Then
                If xmlStruct(key) IsNot Nothing Then
                    result = Convert.ToDouble(xmlStruct(key), formatProvider)
                Else
                    result = [default]
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Turns the stored value into text with ToString and parses that text, so both string and
        ''' already-typed values pass through the same parsing path. Missing keys, Nothing values
        ''' and unparseable text all return the default.
        ''' </summary>
        <Extension()>
        Public Function GetDateTime(ByVal xmlStruct As XmlRpcStruct, _
                                    ByVal key As String, _
                                    ByVal [default] As DateTime) As DateTime
            Contract.Requires(Of NullReferenceException)(xmlStruct IsNot Nothing, "xmlStruct must be not null")
            Contract.Requires(Of ArgumentException)(Not String.IsNullOrEmpty(key), "key must be not null")

            Dim result = [default]

            If xmlStruct.ContainsKey(key) AndAlso xmlStruct(key) IsNot Nothing Then
                ' A fresh DateTimeFormatInfo is built on every call. Both the short and long date
                ' patterns are set to the year-month-day hours:minutes:seconds layout, so the
                ' parser sees a fixed layout instead of the thread culture's patterns.
                Dim dateTimeFormatInfo = New DateTimeFormatInfo() With {
                    .ShortDatePattern = "yyyy-MM-dd HH:mm:ss",
                    .LongDatePattern = "yyyy-MM-dd HH:mm:ss"
                }
                ' TryParse writes DateTime.MinValue into result when parsing fails. The default
                ' therefore has to be assigned again on failure, or the caller would receive
                ' MinValue.
                If Not DateTime.TryParse(xmlStruct(key).ToString(), dateTimeFormatInfo, DateTimeStyles.None, result) Then
                    result = [default]
                End If
            End If

            Return result
        End Function

    End Module
End Namespace
