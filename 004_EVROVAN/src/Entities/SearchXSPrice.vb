Namespace Entities
''' <summary>
''' Represents an XS price search selector
''' </summary>
<Serializable()> _
Public Enum SearchXSPrice
    ''' <summary>
    ''' Select XS price Is EqualsTo 1 or LessThan 2
    ''' </summary>
    All = 0
    ''' <summary>
    ''' Select XS price Is EqualsTo 1
    ''' </summary>
    EqualsTo1 = 1
    ''' <summary>
    ''' Select XS price Is LessThan 2
    ''' </summary>
    LessThan2 = 2
End Enum
End Namespace
