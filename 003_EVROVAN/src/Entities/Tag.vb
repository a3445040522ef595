' Serializable tag entity that pairs a name with an integer popularity count.
Namespace Entities

    <Serializable()> _
    Public Class Tag
        Property Name As String
        Property Popularity As Integer
    End Class

End Namespace
