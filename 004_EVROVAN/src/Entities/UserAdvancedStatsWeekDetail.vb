' Serializable statistics detail that adds an integer Week to UserAdvancedStatsDetail.
Namespace Entities
<Serializable()> _
Public Class UserAdvancedStatsWeekDetail
    Inherits UserAdvancedStatsDetail

#Region "Properties"

    Public Property Week As Integer

#End Region

End Class
End Namespace
