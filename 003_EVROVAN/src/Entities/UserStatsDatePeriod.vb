' Preset date spans for user statistics, running from All (0) to OneMonth (7).
Namespace Entities
<Serializable()>
Public Enum UserStatsDatePeriod
    All
    Today
    Yesterday
    OneDay
    TwoDays
    ThreeDays
    OneWeek
    OneMonth
End Enum
End Namespace
