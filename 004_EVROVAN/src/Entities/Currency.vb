Namespace Entities
    ''' <summary>
    ''' Keyed by String, unlike the Integer-keyed entities beside it.
    ''' </summary>
    <Serializable()> _
    Public Class Currency
        Inherits EntityBase(Of String)

        Public Property Simbol As String
    End Class
End Namespace
