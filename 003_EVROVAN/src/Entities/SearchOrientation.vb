' Orientation choices for searches, numbered All 0, Horizontal 1 and Vertical 2.
Namespace Entities
<Serializable()>
Public Enum SearchOrientation
    All
    Horizontal
    Vertical
End Enum
End Namespace
