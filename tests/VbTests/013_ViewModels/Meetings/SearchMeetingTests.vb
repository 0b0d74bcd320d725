Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Meetings
Imports Xunit
Imports VbTests.DataTests.MariaDb

''' <summary>The meeting search on MariaDB.</summary>
Public Class SearchMeetingTests

    <Fact>
    Public Async Function AMeetingOnTheEndDateIsFound() As Task
        ' A fresh GUID in the title makes the name search match only this row, whatever else the
        ' shared database holds.
        Dim title = "Abschluss " & Guid.NewGuid().ToString("N")
        Dim meeting As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = title, .Von = #2031-09-12 14:00#, .Bis = #2031-09-12 15:00#}
        Store(meeting)
        Try
            ' The end date is midnight of the meeting's day, yet the meeting runs 14:00 to 15:00,
            ' so the search has to treat the end date as covering that whole day.
            Dim search As New SearchMeetingViewModel(Contexts.ContextFactory, Nothing, Nothing, New Rethrowing(), Nothing) With {.Name = title, .StartDate = #2031-09-08#, .EndDate = #2031-09-12#}
            Await search.SearchMeetingsAsync()
            Assert.Equal(meeting.TerminUID, search.Meetings.Single().MeetingUID)
        Finally
            ' Runs even when an assertion fails, so the row never stays behind.
            RemoveRows(Function(c) c.TermineSet, Function(x) x.TerminUID = meeting.TerminUID)
        End Try
    End Function

End Class
