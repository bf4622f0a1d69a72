''' <summary>
''' The activity types about users that UserMessageFormatter formats (ActivityData.ActivityTypeId).
''' The ids follow the last of EkEnumeration.ActivityType's, with which they share one range.
''' </summary>
Public Enum EnumUserActivityType
    User_Blocked = 62
    User_Unblocked = 63
    User_Drived_Profile_Update = 64
End Enum
