' Serializable statistics detail that adds an integer Quarter to UserAdvancedStatsDetail.
Namespace Entities
<Serializable()> _
Public Class UserAdvancedStatsQuarterDetail
    Inherits UserAdvancedStatsDetail

#Region "Properties"

    Public Property Quarter As Integer

#End Region

End Class
End Namespace
