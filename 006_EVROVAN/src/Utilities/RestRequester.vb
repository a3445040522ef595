Namespace Utilities
    ''' <summary>
    ''' Sends the REST requests with HttpWebRequest and hands each reply, or the failure, to the
    ''' caller's callback. The API key goes as the HTTP Basic user name; a session id as the
    ''' session_token parameter (in the query for GET, in the form body for POST).
    ''' </summary>
    Public Class RestRequester

        Public Sub New(ByVal apiKey As String)
            Me.ApiKey = apiKey
        End Sub

        Public Property ApiKey As String

        Public Sub GetResponseAsync(ByVal url As String, ByVal callback As Action(Of String, Exception, Object), ByVal state As Object, ByVal method As String, ByVal postData As String)
            GetResponseAsync(url, Nothing, callback, state, method, postData)
        End Sub

        Public Sub GetResponseAsync(ByVal url As String, ByVal sessionId As String, ByVal callback As Action(Of String, Exception, Object), ByVal state As Object, ByVal method As String, ByVal postData As String)
            ' On failure the callback gets Nothing and the exception. On success it gets the body
            ' decoded as UTF-8 and Nothing. The state object is passed back untouched.
            Send(url, sessionId, method, postData, Sub(bytes, ex) callback(If(bytes Is Nothing, Nothing, Encoding.UTF8.GetString(bytes)), ex, state))
        End Sub

        Public Sub GetResponseBytesAsync(ByVal url As String, ByVal callback As Action(Of Byte(), Exception, Object), ByVal state As Object, ByVal method As String, ByVal postData As String)
            Send(url, Nothing, method, postData, Sub(bytes, ex) callback(bytes, ex, state))
        End Sub

        Private Sub Send(ByVal url As String, ByVal sessionId As String, ByVal method As String, ByVal postData As String, ByVal done As Action(Of Byte(), Exception))
            ' The method is matched ignoring case, so "post" counts as POST. A Nothing method is
            ' not POST and is sent as GET below.
            Dim isPost As Boolean = String.Equals(method, "POST", StringComparison.OrdinalIgnoreCase)
            If sessionId IsNot Nothing Then
                Dim token As String = "session_token=" & Uri.EscapeDataString(sessionId)
                If isPost Then
                    ' Body "content_id=42" with session "s1" becomes
                    ' "content_id=42&session_token=s1". An empty or Nothing body becomes the token
                    ' alone.
                    postData = If(String.IsNullOrEmpty(postData), token, postData & "&" & token)
                Else
                    ' Any non-POST method carries the token in the URL: "…/x" becomes
                    ' "…/x?session_token=s1", and "…/x?a=1" becomes "…/x?a=1&session_token=s1".
                    url &= If(url.Contains("?"), "&", "?") & token
                End If
            End If

            Dim request = DirectCast(WebRequest.Create(url), HttpWebRequest)
            request.Method = If(method, "GET")
            ' The key is the Basic user name with an empty password, so the header holds the
            ' Base64 of "key:". It is sent on the first request, not after a challenge.
            request.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ApiKey & ":"))
            If Not isPost Then
                ' Without POST no body is written, so any postData is ignored.
                request.BeginGetResponse(Sub(ar) ReadResponse(request, ar, done), Nothing)
                Return
            End If

            Dim body As Byte() = Encoding.UTF8.GetBytes(If(postData, ""))
            request.ContentType = "application/x-www-form-urlencoded"
            request.BeginGetRequestStream(
                Sub(ar)
                    Try
                        Using stream = request.EndGetRequestStream(ar)
                            stream.Write(body, 0, body.Length)
                        End Using
                    Catch ex As Exception
                        ' A failure opening or writing the body is reported once, and no response
                        ' is requested.
                        done(Nothing, ex)
                        Return
                    End Try
                    request.BeginGetResponse(Sub(ar2) ReadResponse(request, ar2, done), Nothing)
                End Sub, Nothing)
        End Sub

        Private Shared Sub ReadResponse(ByVal request As HttpWebRequest, ByVal ar As IAsyncResult, ByVal done As Action(Of Byte(), Exception))
            Dim bytes As Byte()
            Try
                ' EndGetResponse throws a WebException for HTTP error statuses as well as for
                ' network failures, so those arrive as exceptions, not bytes.
                Using response = request.EndGetResponse(ar), stream = response.GetResponseStream(), buffer As New MemoryStream()
                    stream.CopyTo(buffer)
                    bytes = buffer.ToArray()
                End Using
            Catch ex As Exception
                done(Nothing, ex)
                Return
            End Try
            ' This call sits outside the Try so that an exception thrown inside the caller's
            ' callback is not caught and reported as a second, failing call.
            done(bytes, Nothing)
        End Sub
    End Class
End Namespace
