Imports System
Namespace Entities
''' <summary>
''' Represents the sort of the search
''' </summary>
<Serializable()> _
Public Enum SearchResultsOrder
    ''' <summary>
    ''' Sort results by relevance
    ''' </summary>
    Relevance = 0
    ''' <summary>
    ''' Sort results by price
    ''' </summary>
    Price = 1
    ''' <summary>
    ''' Sort results by creation date
    ''' </summary>
    Creation = 2
    ''' <summary>
    ''' Sort results by number of views
    ''' </summary>
    ViewNumbers = 3
    ''' <summary>
    ''' Sort results by number of downloads
    ''' </summary>
    DownloadNumbers = 4
End Enum
End Namespace
