' Holds three nullable ids, for a sprint, a customer project and an employment, and any of them
' may be absent.
Namespace Solrotro.Tasks
Public Class NewTaskInfo
    Public Property SprintUID As Nullable(Of Global.System.Guid)
    Public Property CustomerProjectUID As Nullable(Of Global.System.Guid)
    Public Property EmploymentUID As Nullable(Of Global.System.Guid)

End Class
End Namespace
