Namespace Entities
    ''' <summary>
    ''' Serializable is not inherited from EntityBase, so each entity repeats it.
    ''' </summary>
    <Serializable()> _
    Public Class Country
        Inherits EntityBase(Of Integer)
    End Class
End Namespace
