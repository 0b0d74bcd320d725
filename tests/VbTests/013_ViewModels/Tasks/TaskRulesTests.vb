Imports HumanResourcesEnums
Imports Models.Roadmaps.Goals
Imports Models.Solrotro.Calendar
Imports Models.Support
Imports Models.TaskManagement
Imports Models.Tasks
Imports ViewModels.Roadmaps.Lists
Imports ViewModels.Roadmaps.Scheduler
Imports ViewModels.Solrotro.Calendar
Imports ViewModels.Solrotro.Queries
Imports ViewModels.Support.Querys
Imports ViewModels.TaskManagement
Imports Xunit

Public Class TaskRulesTests

    ''' <summary>
    ''' Builds a task with a fresh id and the given state and points.
    ''' </summary>
    Private Shared Function Task(state As AufgabenStatusInternals, points As TaskPoints) As TaskData
        Return New TaskData() With {.TaskUID = Guid.NewGuid(), .StateType = state, .Points = points}
    End Function

    <Fact>
    Public Sub RoadmapSummary_RollsTaskPointsUpToTheGoalAndItsCompletedShare()
        ' A Standby P3 task holding a Neu P2 sub task is placed beside a Completed P5 task under
        ' one goal.
        Dim standby = TaskContentItem.Create(Task(AufgabenStatusInternals.Standby, TaskPoints.P3))
        standby.SubItems = {TaskContentItem.Create(Task(AufgabenStatusInternals.Neu, TaskPoints.P2))}
        Dim goalItem = GoalContentItem.Create(New Goal() With {.Id = Guid.NewGuid(), .Name = "Ziel"})
        goalItem.SubItems = {TaskContentItem.Create(Task(AufgabenStatusInternals.Completed, TaskPoints.P5)), standby}
        Dim appointment = GoalAppointment.Create(goalItem.Goal, goalItem)
        ' Points roll up by state across all levels: the nested Neu P2 counts as on hold, the
        ' Standby P3 parent as in work and the Completed P5 as completed.
        Assert.Equal(2, appointment.PointsOnHold)
        Assert.Equal(3, appointment.PointsInWork)
        Assert.Equal(5, appointment.PointsCompleted)
        ' The completed share is 5 of the 10 points in total, which gives 50.
        Assert.Equal(50, appointment.PointsCompletedPercentage)
        ' A goal appointment created without content items has no points and is expected to report
        ' 0 rather than fail on a zero total.
        Assert.Equal(0, GoalAppointment.Create(goalItem.Goal).PointsCompletedPercentage)
    End Sub

    <Fact>
    Public Sub TaskPresetOverwritings_KeepTheirOwnKeysOnAppendAndSetFieldsAndProperties()
        Dim goal = Guid.NewGuid()
        Dim own As New TaskPresetOverwritingsCollection()
        ' own already sets GoalId; other sets a different GoalId and also Kind.
        own.Overwrite("GoalId", goal)
        Dim other As New TaskPresetOverwritingsCollection()
        other.Overwrite("GoalId", Guid.NewGuid())
        other.Overwrite("Kind", TaskArten.Memo)
        ' Appending keeps own's value for a key it already has and takes only the new key, Kind.
        own.Append(other)
        Dim preset As New NewTaskData()
        own.ApplyOverwritings(preset)
        Assert.Equal(goal, preset.GoalId)
        Assert.Equal(TaskArten.Memo, preset.Kind)
    End Sub

    <Fact>
    Public Sub TaskDataEqualityComparer_TakesTasksOfOneUidAsOne()
        Dim first = Task(AufgabenStatusInternals.Neu, TaskPoints.P1)
        ' This task has the same TaskUID as first but a different name and no state or points.
        Dim copy As New TaskData() With {.TaskUID = first.TaskUID, .Name = "Kopie"}
        Dim tasks = {first, copy, Task(AufgabenStatusInternals.Neu, TaskPoints.P1)}
        ' The comparer treats first and copy as one, so two of the three tasks remain.
        Assert.Equal(2, tasks.Distinct(New TaskDataEqualityComparer()).Count())
    End Sub

    <Fact>
    Public Sub CalendarItems_ShowTheLowestTypeAndPriorityAndSkipRepeatedIds()
        Dim day = New Date(2026, 12, 14)
        ' One day holds three items: meeting is a Meeting with priority 2, holiday a Holiday with
        ' priority 0, and first a Meeting with priority 1.
        Dim meeting As New CalendarItem With {.Id = Guid.NewGuid(), .Day = day, .Typ = CalendarItemTyp.Meeting, .Priority = 2, .Name = "Treffen"}
        Dim holiday As New CalendarItem With {.Id = Guid.NewGuid(), .Day = day, .Typ = CalendarItemTyp.Holiday, .Priority = 0, .Name = "Feiertag"}
        Dim first As New CalendarItem With {.Id = Guid.NewGuid(), .Day = day, .Typ = CalendarItemTyp.Meeting, .Priority = 1, .Name = "Erstes"}
        Dim items As New CalendarItemCollection()
        items.AddItems({holiday, meeting, first})
        ' A second item with meeting's id is added and is expected to be ignored, since Doppelt
        ' never shows up.
        items.AddItems({New CalendarItem With {.Id = meeting.Id, .Day = day, .Typ = CalendarItemTyp.Meeting, .Name = "Doppelt"}})
        ' first wins over holiday despite holiday's lower priority, so the type is compared before
        ' the priority. Between the two meetings, priority 1 beats 2.
        Assert.Same(first, items.GetVisibleItem(day))
        ' The day text lists all three items in that order, one per line, each prefixed with a
        ' dash. The Replace makes the check independent of the platform's newline.
        Assert.Equal("-Erstes" & vbCrLf & "-Treffen" & vbCrLf & "-Feiertag" & vbCrLf, items.GetDayText(day).Replace(Environment.NewLine, vbCrLf))
        ' Looking up the same day at 8 o'clock finds nothing, so items are matched on the exact
        ' Day value.
        Assert.Null(items.GetVisibleItem(day.AddHours(8)))
    End Sub

    <Fact>
    Public Sub SupportBoardQuery_KeepsEntriesEndingOnTheLastDayInTheChosenFilters()
        Dim business = Guid.NewGuid(), department = Guid.NewGuid(), state = Guid.NewGuid(), editor = Guid.NewGuid()
        Dim query = New SupportBoardQuery({business}, {department}, {TaskArten.Task}, {state}, New Date(2026, 12, 1), New Date(2026, 12, 14), {editor}, {TaskMarkierungen.Keine}).AsExpression().Compile()
        Dim entry As New SupportEntry With {.BusinessUID = business, .DepartmentUID = department, .TaskTyp = TaskArten.Task, .StateUID = state, .EditorUID = editor,
                                            .Mark = TaskMarkierungen.Keine, .StartDate = New Date(2026, 12, 2), .EndDate = New Date(2026, 12, 14, 18, 0, 0)}
        ' An end at 18:00 on the last day still passes, so the end bound covers the whole last
        ' day.
        Assert.True(query(entry))
        entry.EndDate = New Date(2026, 12, 15)
        ' An end on the day after the range is dropped, while an entry with no end date at all is
        ' kept.
        Assert.False(query(entry))
        entry.EndDate = Nothing
        Assert.True(query(entry))
        entry.EndDate = New Date(2026, 12, 3)
        ' With the end date back in range, a missing editor fails the editor filter.
        entry.EditorUID = Nothing
        Assert.False(query(entry))
    End Sub

    <Fact>
    Public Sub SupportEntrysQuery_KeepsTheEntriesCreatedFromTheStartToTheEndDayInTheFilters()
        Dim business = Guid.NewGuid(), department = Guid.NewGuid(), project = Guid.NewGuid(), creator = Guid.NewGuid()
        Dim query = New SupportEntrysQuery({business}, {department}, {project}, {TaskArten.Task}, {creator}, {Guid.Empty}, New Date(2026, 12, 1, 9, 0, 0), New Date(2026, 12, 14)).AsExpression().Compile()
        Dim entry As New SupportEntry With {.BusinessUID = business, .DepartmentUID = department, .ProjectUID = project, .TaskTyp = TaskArten.Task, .CreatorUID = creator, .CreationDay = New Date(2026, 12, 14, 17, 30, 0)}
        ' An entry created late on the end day is kept.
        Assert.True(query(entry))
        entry.CreationDay = New Date(2026, 12, 1, 7, 0, 0)
        ' An entry created at 7:00 on the start day is kept even though the start is given as
        ' 9:00, so the start is compared by day.
        Assert.True(query(entry))
        entry.CreationDay = New Date(2026, 12, 15)
        ' An entry created on the day after the end is dropped.
        Assert.False(query(entry))
        entry.CreationDay = New Date(2026, 12, 5)
        ' With the creation day in range, giving the entry an editor id is enough to drop it.
        entry.EditorUID = Guid.NewGuid()
        Assert.False(query(entry))
    End Sub

    <Fact>
    Public Sub BucketSetsQuery_LetsSetsWithoutBusinessOrDepartmentThrough()
        Dim business = Guid.NewGuid()
        ' An empty department list is passed here.
        Dim query = New BucketSetsQuery({business}, {}).AsExpression().Compile()
        Assert.True(query(New Models.ScrumBuckets.BucketSet With {.BusinessUID = business}))
        ' A set with neither a business nor a department passes.
        Assert.True(query(New Models.ScrumBuckets.BucketSet()))
        ' A set with a department is dropped while the filter holds no department.
        Assert.False(query(New Models.ScrumBuckets.BucketSet With {.BusinessUID = business, .DepartmentUID = Guid.NewGuid()}))
        ' A business outside the list is dropped.
        Assert.False(query(New Models.ScrumBuckets.BucketSet With {.BusinessUID = Guid.NewGuid()}))
    End Sub

End Class
