' Sort orders for search results, numbered 0 to 4 in the order listed.
Namespace Entities
<Serializable()>
Public Enum SearchResultsOrder
    Relevance
    Price
    Creation
    ViewNumbers
    DownloadNumbers
End Enum
End Namespace
