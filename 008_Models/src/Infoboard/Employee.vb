' Flattens one employment into a single record of contact and personal details plus the business,
' department and activity it belongs to. Each of these groupings is carried as its own name, color
' and sort key rather than as a linked object, so consumers can group and order without further
' lookups.
Namespace Infoboard
    Public Class Employee
        Public Property EmploymentUID As Guid
        Public Property ActivityColor As Integer
        Public Property ActivityShortname As String
        Public Property ActivitySortId As Integer
        Public Property BusinessColor As Integer
        Public Property BusinessName As String
        Public Property BusinessSortId As Integer
        Public Property BusinessUID As Guid
        Public Property DepartmentColor As Integer
        Public Property DepartmentName As String
        Public Property DepartmentSortId As Integer
        Public Property DepartmentUID As Guid
        Public Property DisplayInStampWatch As Boolean
        Public Property Email As String
        ''' <summary>
        ''' Both employment bounds are nullable, so callers must check HasValue before comparing
        ''' them with a date.
        ''' </summary>
        Public Property EmployedFrom As Date?
        Public Property EmployedTo As Date?
        Public Property Foto As Byte()
        Public Property Gender As Boolean
        ''' <summary>
        ''' Employee and employment deletion are separate flags, so either can be set without the
        ''' other.
        ''' </summary>
        Public Property IsEmployeeDeleted As Boolean
        Public Property IsEmploymentDeleted As Boolean
        Public Property LastName As String
        Public Property Nickname As String
        Public Property State As HumanResourcesEnums.Beschäftigungsstatus
        Public Property Telefone As String
        Public Property Telefone2 As String
    End Class
End Namespace
