' Duplicates a meeting for the given employment and returns the copy.
Imports Models.MeetingManagement

Namespace MeetingManagement.Commands
Public Interface IDuplicateMeetingCommand
    Function DuplicateMeeting(employmentUID As Guid, meeting As Meeting) As Meeting
End Interface
End Namespace
