' Interval units for a time range, from days up to years.
Namespace TaskManagement

    Public Enum TimeRangeIntervals
        Days
        Weeks
        Months
        Years
    End Enum

End Namespace
