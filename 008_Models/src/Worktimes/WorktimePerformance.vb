' Records one typed performance entry tied to a work time through TimeId, with amount, factor and
' note.
Namespace Worktimes
Public Class WorktimePerformance
    Public Property Id As Guid
    Public Property TimeId As Guid
    Public Property Amount As Single
    Public Property Factor As Single
    Public Property Note As String
    Public Property TypeId As Guid
    Public Property TypeName As String
    Public Property TypeSortId As Integer
End Class
End Namespace
