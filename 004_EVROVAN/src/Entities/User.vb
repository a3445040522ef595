Namespace Entities
    ''' <summary>
    ''' Media.Creator holds this type; it has only EntityBase members.
    ''' </summary>
    <Serializable()> _
    Public Class User
        Inherits EntityBase(Of Integer)
    End Class
End Namespace
