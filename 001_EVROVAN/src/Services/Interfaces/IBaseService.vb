' Declares the shared async test and data calls: each Async sub takes an opaque userState and
' reports its result later through the matching Completed event.
Imports EVROVAN.Services.EventArgs

Namespace Services.Interfaces
Public Interface IBaseService

#Region "CoreTests"

	Sub TestAsync(ByVal userState As Object)
	Event TestCompleted(ByVal sender As Object, ByVal e As TestCompletedEventArgs)

	Sub GetDataAsync(ByVal userState As Object)
	Event GetDataCompleted(ByVal sender As Object, ByVal e As GetDataCompletedEventArgs)

#End Region

End Interface
End Namespace
