Namespace Entities
    ''' <summary>
    ''' Only EntityBase members, keyed by Integer; Serializable is repeated here.
    ''' </summary>
    <Serializable()> _
    Public Class Language
        Inherits EntityBase(Of Integer)
    End Class
End Namespace
