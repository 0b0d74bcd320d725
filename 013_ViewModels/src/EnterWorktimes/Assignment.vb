' Describes one item a worktime can be linked to: its kind, identifier, color, names and sort
' position.
Namespace EnterWorktimes
Public Class Assignment
    Public Enum Type
        Business = 0
        Department = 1
        Workplace = 2
        Activity = 3
        [Event] = 4

    End Enum
    Public Property LinkType As Type
    Public Property LinkUID As Guid
    Public Property Color As Integer
    Public Property Name As String
    Public Property ShortName As String
    Public Property SortId As Integer
End Class
End Namespace
