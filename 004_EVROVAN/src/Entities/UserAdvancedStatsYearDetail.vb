' Serializable statistics detail that adds no members to UserAdvancedStatsDetail.
Namespace Entities
<Serializable()> _
Public Class UserAdvancedStatsYearDetail
    Inherits UserAdvancedStatsDetail

End Class
End Namespace
