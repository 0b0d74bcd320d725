' Edits a meeting by id for the user's employment, returning a Boolean.
Namespace MeetingManagement.Commands
    Public Interface IEditMeetingCommand
        Function EditMeeting(userEmploymentUID As Guid, meetingId As Guid) As Boolean
    End Interface
End Namespace
