' Serializable counters for a member's uploaded, accepted, purchased and sold media, plus absolute
' and relative ranking positions.
Namespace Entities

    <Serializable()> _
    Public Class UserStats
        Public Property MediaUploaded As Integer
        Public Property MediaAccepted As Integer
        Public Property MediaPurchased As Integer
        Public Property MediaSold As Integer
        Public Property RankingAbsolute As Integer
        Public Property RankingRelative As Integer
    End Class

End Namespace
