Imports Models.Grouping
Imports Models.Roadmaps
Imports Models.TaskManagement
Imports ViewModels.Grouping
Imports Xunit

Public Class GroupingTests

    <Fact>
    Public Sub StateGroupService_GroupsByStateAndNamesTheEmptyGroup()
        Dim open = Guid.NewGuid()
        ' Two roadmaps share one state and the third has none, so exactly two groups are expected.
        Dim roadmaps = {New Roadmap With {.Groupable_StateId = open, .Groupable_StateName = "Offen", .Groupable_StateSort = 2},
                        New Roadmap With {.Groupable_StateId = open, .Groupable_StateName = "Offen", .Groupable_StateSort = 2},
                        New Roadmap()}
        ' The text given to the constructor becomes the name of the group of items that have no
        ' state.
        Dim service As IGroupService(Of IStateGroupable) = New StateGroupService("Keiner")
        ' GetGroupings also writes each item's Groupable_Id, Groupable_Name and Groupable_Sort
        ' from its state; the asserts below read these back from the roadmaps themselves.
        Dim groups = service.GetGroupings(roadmaps).ToList()
        Assert.Equal(2, groups.Count)
        Assert.Equal(open, roadmaps(1).Groupable_Id)
        Assert.Equal("Offen", roadmaps(1).Groupable_Name)
        Assert.Equal(2, roadmaps(1).Groupable_Sort)
        ' A roadmap without a state gets no id and takes the empty group's name passed to the
        ' constructor.
        Assert.Null(roadmaps(2).Groupable_Id)
        Assert.Equal("Keiner", roadmaps(2).Groupable_Name)
    End Sub

    <Fact>
    Public Sub DateGroupService_SortsDatesIntoDaysWeeksAndMonthsAroundToday()
        ' The second argument stands for today, and 2026-12-02 is a Wednesday.
        Dim wednesday = New Date(2026, 12, 2)
        ' The time of day is ignored: 15:00 on the same day still counts as today.
        Assert.Equal(DateGroupingTypes.Today, DateGroupService.GetGroupingType(wednesday.AddHours(15), wednesday))
        Assert.Equal(DateGroupingTypes.DayAfterTomorrow, DateGroupService.GetGroupingType(New Date(2026, 12, 4), wednesday))
        ' The expected groups put the week boundary between Sunday 6 and Monday 7 December, so
        ' weeks run Monday to Sunday here; the week after next ends on Sunday the 20th, and the
        ' rest of December follows it.
        Assert.Equal(DateGroupingTypes.NextCurrentWeek, DateGroupService.GetGroupingType(New Date(2026, 12, 6), wednesday))
        Assert.Equal(DateGroupingTypes.NextWeek, DateGroupService.GetGroupingType(New Date(2026, 12, 7), wednesday))
        Assert.Equal(DateGroupingTypes.WeekAfterNext, DateGroupService.GetGroupingType(New Date(2026, 12, 20), wednesday))
        Assert.Equal(DateGroupingTypes.NextCurrentMonth, DateGroupService.GetGroupingType(New Date(2026, 12, 21), wednesday))
        ' 31 January is the last day of the next month; from 1 February on, every later date is
        ' simply newer.
        Assert.Equal(DateGroupingTypes.NextMonth, DateGroupService.GetGroupingType(New Date(2027, 1, 31), wednesday))
        Assert.Equal(DateGroupingTypes.Newer, DateGroupService.GetGroupingType(New Date(2027, 2, 1), wednesday))
        ' 30 November is both the day before yesterday and the Monday of the current week; the day
        ' group takes precedence over the week group.
        Assert.Equal(DateGroupingTypes.DayBeforeYesterday, DateGroupService.GetGroupingType(New Date(2026, 11, 30), wednesday))
        ' Going back from here, the weeks of 23 to 29 and 16 to 22 November come next, then the
        ' rest of November, then everything older.
        Assert.Equal(DateGroupingTypes.LastWeek, DateGroupService.GetGroupingType(New Date(2026, 11, 29), wednesday))
        Assert.Equal(DateGroupingTypes.PenultimateWeek, DateGroupService.GetGroupingType(New Date(2026, 11, 16), wednesday))
        Assert.Equal(DateGroupingTypes.LastMonth, DateGroupService.GetGroupingType(New Date(2026, 11, 15), wednesday))
        Assert.Equal(DateGroupingTypes.Older, DateGroupService.GetGroupingType(New Date(2026, 10, 31), wednesday))
    End Sub

    <Fact>
    Public Sub DateGroupService_GivesTasksTheirDateGroup()
        ' Two tasks share today's date, so only two groups are built, and the day names come out
        ' in German.
        Dim tasks = {New TaskData With {.PlannedStart = Date.Today}, New TaskData With {.PlannedStart = Date.Today.AddDays(1)}, New TaskData With {.PlannedStart = Date.Today}}
        Dim groups = New DateGroupService().GetGroupings(tasks).ToList()
        Assert.Equal(2, groups.Count)
        Assert.Equal(DateGroupingTypes.Today, tasks(2).Groupable_Type)
        Assert.Equal("Heute", tasks(2).Groupable_Name)
        Assert.Equal("Morgen", tasks(1).Groupable_Name)
    End Sub

End Class
