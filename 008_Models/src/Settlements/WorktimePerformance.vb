' Describes one performance entry held in Worktime.Performances, with a day, a type with name and
' colour, a factor and a value.
Namespace Settlements
Public Class WorktimePerformance

    Public Property Id() As Guid
    Public Property Day As Date
    Public Property TimeId As Guid
    Public Property TypeId As Guid
    Public Property TypeColor As Integer
    Public Property TypeName As String
    Public Property Factor As Single
    Public Property Value As Single

End Class
End Namespace
