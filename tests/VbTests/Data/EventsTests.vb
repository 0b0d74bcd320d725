Imports Models.Events
Imports Models.MeetingManagement
Imports Repositories.MeetingManagement
Imports Repositories.Events
Imports Xunit

Namespace DataTests
    ''' <summary>Events and meetings on MariaDB.</summary>
    Public Class EventsTests
        ''' <summary>
        ''' Checks agenda items and meeting polls by saving through one repository and reading back
        ''' through new AgendaRepository, MeetingPollsRepository and MeetingPollOptionsRepository
        ''' instances. The first test moves an agenda item to another event and then deletes it. The
        ''' second adds a poll and its two options. It saves them with both repositories'
        ''' SaveChanges called on the one context a single Save call passes in, then deletes them
        ''' the same way.
        ''' </summary>
        <Fact>
        Public Sub AgendaItemMovedToAnotherEventLeavesTheFirst()
            Dim firstEvent = Guid.NewGuid(), secondEvent = Guid.NewGuid()
            Dim agenda As New AgendaRepository(Contexts.ContextFactory)
            ' Start and End differ by fifteen minutes, so the End read back can be compared to the
            ' exact minute.
            Dim top As New AgendaTop With {.AgendaTopUID = Guid.NewGuid(), .EventUID = firstEvent, .Id = 1, .Name = "Begrüßung", .CreatedAt = #2030-05-04 10:00:00#, .CreatorUID = Guid.NewGuid(), .Start = #2030-05-06 09:00:00#, .End = #2030-05-06 09:15:00#}
            agenda.Add(top)
            Save(AddressOf agenda.SaveChanges)

            Dim again As New AgendaRepository(Contexts.ContextFactory)
            Dim loaded = again.GetEventTops(firstEvent).Single()
            Assert.Equal("Begrüßung", loaded.Name)
            Assert.Equal(#2030-05-06 09:15:00#, loaded.End.Value)
            loaded.EventUID = secondEvent
            ' The next assertion expects the first event to be empty already before saving, so
            ' GetEventTops is expected to reflect the change this repository has marked.
            again.MarkAsChanged(loaded)
            Assert.Empty(again.GetEventTops(firstEvent))
            Save(AddressOf again.SaveChanges)

            Dim afterwards As New AgendaRepository(Contexts.ContextFactory)
            Assert.Empty(afterwards.GetEventTops(firstEvent))
            Dim moved = afterwards.GetEventTops(secondEvent).Single()
            afterwards.Delete(moved)
            Save(AddressOf afterwards.SaveChanges)
            ' GetTop is expected to return Nothing once the item's row is gone.
            Assert.Null(New AgendaRepository(Contexts.ContextFactory).GetTop(top.AgendaTopUID))
        End Sub

        <Fact>
        Public Sub MeetingPollIsSavedWithItsOptionsInOneContext()
            Dim meetingId = Guid.NewGuid()
            Dim polls As New MeetingPollsRepository(Contexts.ContextFactory)
            Dim options As New MeetingPollOptionsRepository(Contexts.ContextFactory)
            Dim poll As New MeetingPoll With {.PollUID = Guid.NewGuid(), .MeetingUID = meetingId, .Name = "Termin für das Sommerfest", .SortId = 1}
            polls.Add(poll)
            options.Add(New PollOption With {.OptionUID = Guid.NewGuid(), .PollUID = poll.PollUID, .Name = "Freitag", .SortId = 1})
            options.Add(New PollOption With {.OptionUID = Guid.NewGuid(), .PollUID = poll.PollUID, .Name = "Samstag", .SortId = 2})
            ' Both repositories save on the same context passed in by Save, so the poll and its
            ' options are written in one go.
            Save(Sub(context)
                     polls.SaveChanges(context)
                     options.SaveChanges(context)
                 End Sub)

            Dim loaded = New MeetingPollsRepository(Contexts.ContextFactory).GetMeetingPolls(meetingId).Single()
            Assert.Equal("Termin für das Sommerfest", loaded.Name)
            Dim againOptions As New MeetingPollOptionsRepository(Contexts.ContextFactory)
            ' Sorting by SortId makes the name comparison independent of the order GetPollOptions
            ' returns.
            Dim loadedOptions = againOptions.GetPollOptions({poll.PollUID}).OrderBy(Function(o) o.SortId).ToList()
            Assert.Equal({"Freitag", "Samstag"}, loadedOptions.Select(Function(o) o.Name))

            Dim againPolls As New MeetingPollsRepository(Contexts.ContextFactory)
            againPolls.Delete(loaded)
            ' Each loaded option is deleted through the same options repository whose SaveChanges
            ' runs in the second Save.
            loadedOptions.ForEach(AddressOf againOptions.Delete)
            Save(Sub(context)
                     againPolls.SaveChanges(context)
                     againOptions.SaveChanges(context)
                 End Sub)
            Assert.Empty(New MeetingPollsRepository(Contexts.ContextFactory).GetMeetingPolls(meetingId))
            Assert.Empty(New MeetingPollOptionsRepository(Contexts.ContextFactory).GetPollOptions({poll.PollUID}))
        End Sub
    End Class
End Namespace
