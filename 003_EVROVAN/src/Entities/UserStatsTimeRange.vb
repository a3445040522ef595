' Time ranges for user statistics, Day (0) through Year (4), passed as range.
Namespace Entities
<Serializable()>
Public Enum UserStatsTimeRange
    Day
    Week
    Month
    Quarter
    Year
End Enum
End Namespace
