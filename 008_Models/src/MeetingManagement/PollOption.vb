' One selectable option of a poll, linked through PollUID and ordered by SortId.
Namespace MeetingManagement
Public Class PollOption

    Public Property OptionUID As Guid
    Public Property PollUID As Guid
    Public Property Color As Integer
    Public Property Name As String
    Public Property SortId As Integer
    Public Property Info As String

End Class
End Namespace
