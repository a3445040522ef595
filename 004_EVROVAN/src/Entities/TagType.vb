Namespace Entities
''' <summary>
''' Types of Tags
''' </summary>
<Serializable()> _
Public Enum TagType
    ''' <summary>
    ''' Most used tags by the partner
    ''' </summary>
    Used = 0
    ''' <summary>
    ''' Most searched tags on Telrolin
    ''' </summary>
    Searched = 1
End Enum
End Namespace
