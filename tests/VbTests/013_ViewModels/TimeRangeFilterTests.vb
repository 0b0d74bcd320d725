Imports HumanResourcesEnums
Imports ViewModels
Imports ViewModels.Services
Imports Xunit

Public Class TimeRangeFilterTests

    <Fact>
    Public Sub TimeRangeFilter_SetsTheIntervalOfTheChosenSpanAndTime()
        ' Starts with today as both the start and the end, and with German display names.
        Dim filter As New TimeRangeFilter(Date.Today, Date.Today, New GermanStringsService())
        Dim changes = 0
        AddHandler filter.SelectedRangeChanged, Sub() changes += 1
        ' Monday of this week: DayOfWeek counts Sunday as 0, so (d + 6) Mod 7 gives the days since
        ' Monday, e.g. Wednesday 3 gives 2 and Sunday 0 gives 6.
        Dim monday = Date.Today.AddDays(-((Date.Today.DayOfWeek + 6) Mod 7))

        ' Under the starting span, Previous gives last week, from Monday to Sunday.
        filter.SelectedFilterTime = FilterTimeSpanActualities.Previous
        Assert.Equal(monday.AddDays(-7), filter.IntervalStart)
        Assert.Equal(monday.AddDays(-1), filter.IntervalEnd)

        ' Changing the span keeps Previous, so the interval becomes the whole previous month, from
        ' its first day to the day before this month's first.
        filter.SelectedFilterSpan = FilterTimeSpans.Month
        Dim firstOfMonth = New Date(Date.Today.Year, Date.Today.Month, 1)
        Assert.Equal(firstOfMonth.AddMonths(-1), filter.IntervalStart)
        Assert.Equal(firstOfMonth.AddDays(-1), filter.IntervalEnd)

        ' LastYet keeps the previous month's start and stretches the end to yesterday.
        filter.SelectedFilterTime = FilterTimeSpanActualities.LastYet
        Assert.Equal(firstOfMonth.AddMonths(-1), filter.IntervalStart)
        Assert.Equal(Date.Today.AddDays(-1), filter.IntervalEnd)
        ' One SelectedRangeChanged for each of the three settings.
        Assert.Equal(3, changes)
        Assert.Equal("Woche", filter.FilterSpans.First().Name)
    End Sub

End Class
