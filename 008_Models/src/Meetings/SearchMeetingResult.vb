' A meeting found by a search, holding its name and time range.
Namespace Meetings
Public Class SearchMeetingResult

    Public Property MeetingUID As Guid
    Public Property Name As String
    Public Property StartTime As Date
    Public Property EndTime As Date

End Class
End Namespace
