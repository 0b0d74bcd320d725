' Links one task to one meeting and keeps the meeting's name and day alongside.
Namespace TaskManagement
    Public Class MeetingLink
        Property TaskMeetingUID As Guid
        Property TaskUID As Guid
        Property MeetingUID As Guid
        Property MeetingName As String
        Property MeetingDay As Date
    End Class
End Namespace
