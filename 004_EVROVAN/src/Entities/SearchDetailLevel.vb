Namespace Entities
''' <summary>
''' All levels of search details
''' </summary>
<Serializable()> _
Public Enum SearchDetailLevel
    'All detail levels of search
    ''' <summary>
    ''' Search for the usual data parameters
    ''' </summary>
    Base = 0

    ''' <summary>
    ''' Search for usual data parameters plus All related medias
    ''' </summary>
    Extended = 1
End Enum
End Namespace
