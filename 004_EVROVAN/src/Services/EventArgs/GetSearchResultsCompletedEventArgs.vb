Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguemnts for the GetSearchResultsCompleted event.
''' </summary>
Public Class GetSearchResultsCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property NumberOfResults As Integer
    Public Property MediaList As IEnumerable(Of Media)
    ''' <summary>
    ''' Request and Columns travel with the results, so a handler can tell which search returned
    ''' them.
    ''' </summary>
    Public Property Request As SearchRequest
    Public Property Columns As SearchResultsColumns

End Class
End Namespace
