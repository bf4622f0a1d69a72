''' <summary>
''' Three schedule states pinned to the values 0, 1 and 2.
''' </summary>
Public Enum ScheduleStatus
    Disabled = 0
    Enabled = 1
    Paused = 2
End Enum
