' Holds one correction request for a work time as a flat record. The employment, business,
' department, workplace, activity and optional event it refers to are each carried as an id
' together with display names, short names and colors, so the request can be shown without further
' lookups.
Imports HumanResourcesEnums
Namespace Worktimes.CorrectionRequests
Public Class CorrectionRequest
    Public Property CorrectionId As Guid
    Public Property CorrectionType As CorrectionRequestType
    ''' <summary>
    ''' Nullable, so a request can exist without any linked time record.
    ''' </summary>
    Public Property TimeId As Guid?
    Public Property EmploymentId As Guid
    Public Property EmploymentImage As Byte()
    Public Property EmploymentNickname As String
    Public Property EmployeeId As Integer
    Public Property BusinessId As Guid
    Public Property BusinessName As String
    Public Property BusinessShortname As String
    Public Property BusinessColor As Integer
    Public Property DepartmentId As Guid
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String
    Public Property DepartmentColor As Integer
    Public Property WorkplaceId As Guid
    Public Property WorkplaceShortname As String
    Public Property WorkplaceName As String
    Public Property WorkplaceColor As Integer
    Public Property WorkplaceSortId As Integer
    Public Property ActivityId As Guid
    Public Property ActivityName As String
    Public Property EventId As Guid?
    Public Property EventName As String
    Public Property Day As Date
    ''' <summary>
    ''' Either bound may be left unset, independently of Day.
    ''' </summary>
    Public Property From As Date?
    Public Property Until As Date?
    Public Property Break As Double
    Public Property State As ZeitenStatusEinsatz
    Public Property Note As String
    Public Property IsDeleted As Boolean
    ''' <summary>
    ''' Both post counts are plain settable values; the class derives neither of them.
    ''' </summary>
    Public Property AllPostsCount As Integer
    Public Property UnreadPostsCount As Integer
End Class
End Namespace
