' Base service contract in the event-based async shape: each operation has a blocking Function, an
' Async Sub that takes a caller's userState object, and a Completed event typed with its own args
' class.
Imports EVROVAN.Entities

Namespace Services.Interfaces
Public Interface IBaseService

#Region "Methods"

    Function Test() As Boolean
    Sub TestAsync(ByVal userState As Object)
    Event TestCompleted(ByVal sender As Object, ByVal e As EventArgs.TestCompletedEventArgs)

    Function GetData() As TelrolinData
    Sub GetDataAsync(ByVal userState As Object)
    Event GetDataCompleted(ByVal sender As Object, ByVal e As EventArgs.GetDataCompletedEventArgs)

#End Region

End Interface
End Namespace
