Namespace Utilities
    ''' <summary>
    ''' Error Messages: the message of each error code the service returns.
    ''' </summary>
    Friend NotInheritable Class TelrolinErrorMessages
        ''' <summary>
        ''' Keys are compared as exact strings, so "020" and "20" are different codes and only "020"
        ''' is listed. Some messages keep leading or trailing spaces.
        ''' </summary>
        Private Shared ReadOnly _Messages As New Dictionary(Of String, String) From {
            {"1", "Service currently unavailable "}, {"2", "Failed to parse request"},
            {"10", " Missing API Key"}, {"11", "Invalid API Key"},
            {"31", "Invalid Method"}, {"32", "Method not Available"},
            {"100", "Missing Media ID"}, {"101", "Invalid Media ID"},
            {"2001", "Invalid Language ID"}, {"2101", "Invalid Thumbnail Size"},
            {"301", "Invalid Category ID"}, {"5001", "Invalid Tag Type"}, {"601", "Invalid Color ID"},
            {"4000", "Login Failed"}, {"4001", "Invalid User"}, {"4002", "Bad Login or Password"},
            {"020", "Missing Session Token"}, {"021", "Invalid Session Token"},
            {"2401", "Invalid Gallery ID"}, {"2301", "Invalid Gallery Name"}, {"10000", "Unknown Gallery ID"},
            {"2402", "Unknown media ID "}}
        Private Const _DefaultMessage As String = "Internal error"

        ''' <summary>
        ''' The private constructor means the class is used only through its Shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>The message of the code, or the default message for an unknown code.</summary>
        Public Shared Function GetMessageByErrorCode(ByVal errorCode As String) As String
            ' For example, "11" gives "Invalid API Key" and "99" gives "Internal error". A Nothing
            ' code makes ContainsKey throw ArgumentNullException.
            Return If(_Messages.ContainsKey(errorCode), _Messages(errorCode), _DefaultMessage)
        End Function

        Public Shared Function GetDefaultMessage() As String
            ' This is the same constant returned for unknown codes.
            Return _DefaultMessage
        End Function
    End Class
End Namespace
