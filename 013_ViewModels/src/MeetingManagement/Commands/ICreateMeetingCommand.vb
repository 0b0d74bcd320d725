' Creates a meeting and returns its id or Nothing, or creates one quickly from a preset and
' returns the meeting.
Imports Models.MeetingManagement

Namespace MeetingManagement.Commands
    Public Interface ICreateMeetingCommand
        Function CreateMeeting() As Guid?
        Function QuickCreateMeeting(preset As QuickMeetingPreset) As Meeting
    End Interface
End Namespace
