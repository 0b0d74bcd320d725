' Describes a meeting by ID, name, start time and category color.
Namespace Assignment
Public Class AssignmentMeeting
    Public Property Id As Guid
    Public Property CategoryColor As Integer
    Public Property Name As String
    Public Property StartTime As DateTime

End Class
End Namespace
