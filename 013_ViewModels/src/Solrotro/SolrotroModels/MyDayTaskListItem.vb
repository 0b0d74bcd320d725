' Holds one task row for a "my day" list: an id, a parent id, a colour, a name, state icon bytes
' and the task data behind it.
Namespace Solrotro.SolrotroModels
Public Class MyDayTaskListItem
    Public Property Id As Guid
    Public Property ParentId As Guid
    Public Property Color As Integer
    Public Property Name As String
    Public Property StateIcon As Byte()
    Public Property Task As Models.TaskManagement.TaskData
End Class
End Namespace
