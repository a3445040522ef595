Namespace Entities
''' <summary>
''' Represents a video duration
''' </summary>
<Serializable()> _
Public Enum SearchVideoDuration
    ''' <summary>
    ''' Select All video duration
    ''' </summary>
    All = 0
    ''' <summary>
    ''' Select video duration From 0 To 10 seconds
    ''' </summary>
    From0To10Seconds = 1
    ''' <summary>
    ''' Select video duration From 10 To 20 seconds
    ''' </summary>
    From10To20Seconds = 2
    ''' <summary>
    ''' Select video duration From 20 To 30 seconds
    ''' </summary>
    From20To30Seconds = 3
    ''' <summary>
    ''' Select video duration more than 30 seconds
    ''' </summary>
    MoreThan30Seconds = 4
End Enum
End Namespace
