Imports System
Namespace Entities
''' <summary>
''' represents the thumbnail size
''' </summary>
<Serializable()> _
Public Enum SearchThumbnailSize
    ''' <summary>
    ''' size 30
    ''' </summary>
    Size30 = 0
    ''' <summary>
    ''' size 110
    ''' </summary>
    Size110 = 1
    ''' <summary>
    ''' size 400
    ''' </summary>
    Size400 = 2
End Enum
End Namespace
