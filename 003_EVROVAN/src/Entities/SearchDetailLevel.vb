' Search detail levels for the entities, with Base numbered 0 and Extended numbered 1.
Namespace Entities
<Serializable()>
Public Enum SearchDetailLevel
    Base
    Extended
End Enum
End Namespace
