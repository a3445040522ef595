' Carries a Media sequence and a separate integer NumberOfResults; nothing here keeps the two
' equal.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetSearchResultsCompletedEventArgs
        Inherits BaseCompletedEventArgs
        Public Property NumberOfResults() As Integer
        Public Property MediaList() As IEnumerable(Of Media)
    End Class
End Namespace
