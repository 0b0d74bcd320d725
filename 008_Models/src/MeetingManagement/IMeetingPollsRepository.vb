' Repository for MeetingPoll. Unlike options and votes, polls are listed per single meeting id.
Namespace MeetingManagement
    Public Interface IMeetingPollsRepository

        Sub Add(poll As MeetingPoll)
        Sub Delete(poll As MeetingPoll)
        Sub MarkAsChanged(poll As MeetingPoll)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetPoll(id As Guid) As MeetingPoll
        Function GetMeetingPolls(meetingId As Guid) As IEnumerable(Of MeetingPoll)

    End Interface
End Namespace
