Namespace Exceptions
''' <summary>
''' Defines a base exception class to be thrown when errors with the Telrolin web service occure.
''' </summary>
Public Class TelrolinException
    Inherits Exception

#Region "Properties"

    ''' <summary>
    ''' No constructor sets Code. A thrower must assign it after construction, or it stays Nothing.
    ''' </summary>
    Public Property Code As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the TelrolinException class.
    ''' </summary>
    ''' <param name="message">The Error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the TelrolinException class.
    ''' </summary>
    Public Sub New()
        ' The parameterless form leaves the message to the base Exception default.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the TelrolinException class.
    ''' </summary>
    ''' <param name="message">The Error message that explains the reason for the exception.</param>
    ''' <param name="innerException">The exception that is the cause of the current exception. if the innerException parameter 
    ''' is not a null reference, the current exception is raised in catch block that handles the inner exception.</param>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        ' Keeps the underlying failure as InnerException for callers that inspect it.
        MyBase.New(message, innerException)
    End Sub

#End Region

End Class
End Namespace
