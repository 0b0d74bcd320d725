Imports Lorvator.DataModels.HumanResources
Imports Models.WorktimesStamping
Imports Repositories.WorktimesStamping
Imports Xunit

Namespace DataTests
    ''' <summary>Worktimes stamped at an event's check-in through 012's times unit of work on MariaDB.</summary>
    Public Class WorktimesStampingTests
        <Fact>
        Public Sub EventTimeIsStampedWithABreakAndEndedWithItsNetHours()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid(), eventId = Guid.NewGuid()
            Store(New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Messehalle", .Kürzel = "MH"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Einlass", .Kürzel = "EL"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Kasse", .Kürzel = "KA"})
            Dim times As New TimesUnitOfWork(Contexts.ContextFactory)
            ' The new time takes its workplace and business names from the stored workplace rows,
            ' and it stays open until an end is stamped.
            Dim time = times.Stamping.StampNewTime(New WorktimeAssignmentPreset With {.EmploymentUID = Guid.NewGuid(), .WorkplaceUID = workplaceId, .EventUID = eventId}, #2031-04-02 08:00:00#)
            Assert.Equal({"Kasse", "Messehalle"}, {time.WorkplaceName, time.BusinessName})
            Assert.True(time.IsOpen)

            ' The break is a time record of its own, started and ended within the work time.
            Dim break = times.Stamping.StampBreakStart(time, #2031-04-02 12:00:00#)
            times.Stamping.StampBreakEnd(break, #2031-04-02 12:30:00#)
            times.Stamping.StampEndTime(time, #2031-04-02 16:30:00#)
            ' Worked from 08:00 to 16:30 gives 8.5 hours; minus the 30-minute break, that leaves
            ' 8.0 net hours.
            Assert.Equal(8.0, time.WorkedHours)

            ' Ordering by IsBreak puts the work time (False) before the break (True). The work
            ' time carries the 0.5-hour break and 8.0 net hours, and the break is closed.
            Dim stored = times.Stamping.GetEventsWorktimes({eventId}, #2031-04-02#).OrderBy(Function(x) x.IsBreak).ToList()
            Assert.Equal({time.TimeUID, break.TimeUID}, stored.Select(Function(x) x.TimeUID))
            Assert.Equal({0.5, 8.0}, {stored(0).Break, stored(0).WorkedHours})
            Assert.False(stored(1).IsOpen)
        End Sub
    End Class
End Namespace
