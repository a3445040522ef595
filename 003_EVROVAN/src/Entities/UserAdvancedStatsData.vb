' Holds one statistics series as detail rows plus a ToBeGenerated flag.
Namespace Entities

    <Serializable()> _
    Public Class UserAdvancedStatsData
        Public Property Details As IEnumerable(Of UserAdvancedStatsDetail)
        Public Property ToBeGenerated As Boolean
    End Class

End Namespace
