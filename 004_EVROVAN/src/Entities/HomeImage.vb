Namespace Entities
    ''' <summary>
    ''' Mapped from the home-page JSON array and cached per language id.
    ''' </summary>
    <Serializable()> _
    Public Class HomeImage
        Inherits EntityBase(Of Integer)

        Public Property Url As String
        Public Property Src As String
    End Class
End Namespace
