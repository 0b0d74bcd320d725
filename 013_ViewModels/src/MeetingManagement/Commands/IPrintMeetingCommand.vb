' Prints the meeting with the given id.
Namespace MeetingManagement.Commands
    Public Interface IPrintMeetingCommand
        Sub PrintMeeting(MeetingId As Guid)
    End Interface
End Namespace
