' Repository for PollOption. GetPollOptions takes a set of poll ids, such as those of the polls
' returned by GetMeetingPolls.
Namespace MeetingManagement
    Public Interface IMeetingPollOptionsRepository

        Sub Add([option] As PollOption)
        Sub Delete([option] As PollOption)
        Sub MarkAsChanged([option] As PollOption)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetOption(id As Guid) As PollOption
        Function GetPollOptions(pollIds As IEnumerable(Of Guid)) As IEnumerable(Of PollOption)

    End Interface
End Namespace
