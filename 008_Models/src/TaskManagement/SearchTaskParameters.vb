' Bundles the filters for a task search: sets of business, department, excluded and filter task
' Guids, an optional project, free text and a time window.
Namespace TaskManagement
    Public Class SearchTaskParameters
        Public Businesses As IEnumerable(Of Guid)
        Public Departments As IEnumerable(Of Guid)
        Public ExcludedTasks As IEnumerable(Of Guid)
        Public FilterProject As Guid?
        Public FilterTasks As IEnumerable(Of Guid)
        Public SearchText As String
        Public Timespan As SearchTimespan
    End Class
End Namespace
