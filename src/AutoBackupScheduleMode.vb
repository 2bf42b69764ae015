''' <summary>
''' INI [AutoBackup] ScheduleMode: 0 every IntervalHours, 1 once a day at DailyTime.
''' </summary>
Public Enum AutoBackupScheduleMode
    IntervalHours = 0
    DailyTime = 1
End Enum
