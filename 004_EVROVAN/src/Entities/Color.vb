Namespace Entities
    ''' <summary>
    ''' Adds no members; everything comes from EntityBase with an Integer key.
    ''' </summary>
    <Serializable()> _
    Public Class Color
        Inherits EntityBase(Of Integer)
    End Class
End Namespace
