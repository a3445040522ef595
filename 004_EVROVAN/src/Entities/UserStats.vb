Imports EVROVAN.Entities

Namespace Entities
''' <summary>
''' Plain counters. For both rankings a smaller number is better, so sort ascending to put the best
''' first.
''' </summary>
<Serializable()> _
Public Class UserStats

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the number of media the user has uploaded.
    ''' </summary>
    Public Property MediaUploaded As Integer

    ''' <summary>
    ''' Gets or sets the number of media the user has had accepted by Admin.
    ''' </summary>
    Public Property MediaAccepted As Integer

    ''' <summary>
    ''' Gets or sets the numbers of media the user has purchased.
    ''' </summary>
    Public Property MediaPurchased As Integer

    ''' <summary>
    ''' Gets or sets the numbers of media the user has sold.
    ''' </summary>
    Public Property MediaSold As Integer

    ''' <summary>
    ''' Gets or sets the users absolut ranking (where 1 is the highest).
    ''' </summary>
    Public Property RankingAbsolute As Integer

    ''' <summary>
    ''' Gets or sets the users relative ranking (where 1 is the highest)
    ''' </summary>
    Public Property RankingRelative As Integer

#End Region

End Class
End Namespace
