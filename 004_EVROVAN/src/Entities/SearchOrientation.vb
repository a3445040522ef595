Imports System
Namespace Entities
''' <summary>
''' Represents the orientation variable search
''' </summary>
<Serializable()> _
Public Enum SearchOrientation
    ''' <summary>
    ''' Select All orientations
    ''' </summary>
    All = 0
    ''' <summary>
    ''' Select Horizontal orientation
    ''' </summary>
    Horizontal = 1
    ''' <summary>
    ''' Select Vertical orientation
    ''' </summary>
    Vertical = 2
End Enum
End Namespace
