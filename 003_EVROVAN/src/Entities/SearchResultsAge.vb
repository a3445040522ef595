' Age choices for search results, running from All (0) to TwoYears (5).
Namespace Entities
<Serializable()>
Public Enum SearchResultsAge
    All
    OneWeek
    OneMonth
    SixMonths
    OneYear
    TwoYears
End Enum
End Namespace
