' Four time-range sizes, Month through Year, numbered 0 to 3 in order.
Namespace Analysis.ArticleProgress
    Public Enum TimeRanges As Integer
        Month = 0
        Quarter = 1
        HalfYear = 2
        Year = 3
    End Enum
End Namespace
