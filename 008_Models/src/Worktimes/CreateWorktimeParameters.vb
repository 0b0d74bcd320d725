' Carries the inputs for creating a work time; every property is nullable, so a caller sets only
' the values it has.
Namespace Worktimes
Public Class CreateWorktimeParameters

    Public Property ActivityUID As Nullable(Of Guid)
    Public Property BusinessUID As Nullable(Of Guid)
    Public Property DepartmentUID As Nullable(Of Guid)
    Public Property EmploymentUID As Nullable(Of Guid)
    Public Property EventUID As Nullable(Of Guid)
    Public Property PlanUID As Nullable(Of Guid)
    Public Property WorkplaceUID As Nullable(Of Guid)
    Public Property WorktimeUID As Nullable(Of Guid)
    Public Property Day As Nullable(Of DateTime)
    ''' <summary>
    ''' Start and end are TimeSpan values kept apart from the Day date.
    ''' </summary>
    Public Property Workend As Nullable(Of TimeSpan)
    Public Property Workstart As Nullable(Of TimeSpan)

End Class
End Namespace
