Imports System
Namespace Entities
''' <summary>
''' Represents the all search results types
''' </summary>
<Serializable(), _
Flags()> _
Public Enum SearchResultsContentType
    ''' <summary>
    ''' Select the Photos content type
    ''' </summary>
    Photo = 1
    ''' <summary>
    ''' Select the Illustrations content type
    ''' </summary>
    Illustration = 2
    ''' <summary>
    ''' Select the Videos content type
    ''' </summary>
    Video = 4
    ''' <summary>
    ''' Select the Vectors content type
    ''' </summary>
    Vector = 8
    ''' <summary>
    ''' Select all content type
    ''' </summary>
    All = Photo Or Illustration Or Video Or Vector
End Enum
End Namespace
