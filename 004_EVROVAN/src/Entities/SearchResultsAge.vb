Imports System
Namespace Entities
''' <summary>
''' Represents the age of the search results
''' </summary>
<Serializable()> _
Public Enum SearchResultsAge
    ''' <summary>
    ''' Select All results
    ''' </summary>
    All = 0
    ''' <summary>
    ''' Select results age one week or less
    ''' </summary>
    OneWeek = 1
    ''' <summary>
    ''' Select results age one month or less
    ''' </summary>
    OneMonth = 2
    ''' <summary>
    ''' Select results age six months or less
    ''' </summary>
    SixMonths = 3
    ''' <summary>
    ''' Select results age one year or less
    ''' </summary>
    OneYear = 4
    ''' <summary>
    ''' Select results age two years or less
    ''' </summary>
    TwoYears = 5
End Enum
End Namespace
