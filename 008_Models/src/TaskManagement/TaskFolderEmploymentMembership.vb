' Records an employment's membership in a folder keyed by ProjectId, carrying business and
' department names and colors, a function text and optional validity dates.
Namespace TaskManagement
Public Class TaskFolderEmploymentMembership
    Public Property MembershipId As Guid
    Public Property ProjectId As Guid
    Public Property EmploymentId As Guid
    Public Property EmploymentName As String
    Public Property BusinessId As Guid
    Public Property BusinessShortname As String
    Public Property BusinessColor As Integer
    Public Property DepartmentId As Guid
    Public Property DepartmentShortname As String
    Public Property DepartmentColor As Integer
    Public Property [Function] As String
    Public Property ValidFrom As Date?
    Public Property ValidUntil As Date?
End Class
End Namespace
