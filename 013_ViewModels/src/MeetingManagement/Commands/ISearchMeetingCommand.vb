' Searches for a meeting and returns the search result.
Imports Models.Meetings

Namespace MeetingManagement.Commands
    Public Interface ISearchMeetingCommand
        Function SearchMeeting() as SearchMeetingResult
    End Interface
End Namespace
