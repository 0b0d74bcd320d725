' Holds one employment as a flat record: the employee's personal data, the default business,
' department, activity and workplace with their colors, short names and sort ids, and the contract
' hour limits. Every member is a plain auto-property with no validation or logic. The imported
' enum namespace supplies the types of Category and State.
Imports HumanResourcesEnums

Namespace Employees
Public Class Employment

    Public Property EmploymentUID As Guid
    ''' <summary>
    ''' Nullable dates stay Nothing when no value is known, so callers must check HasValue before
    ''' reading them.
    ''' </summary>
    Public Property EmployeeBirthday As Nullable(Of Date)
    Public Property EmployeeFirstName As String
    Public Property EmployeeLastName As String
    Public Property EmployeeName As String
    Public Property EmployeeShortName As String
    ''' <summary>
    ''' Raw image bytes that may be Nothing; no image format is enforced here.
    ''' </summary>
    Public Property EmployeeFoto As Byte()
    Public Property EmployeeId As Integer
    Public Property EmployeeColor As Integer
    Public Property EmployedFrom As Nullable(Of Date)
    Public Property EmployesUntil As Nullable(Of Date)
    Public Property EmployeeUID As Guid
    Public Property EmployeePostcode As String
    Public Property EmployeeCity As String
    Public Property EmployeeStreet As String
    Public Property Category As MitarbeiterKategorie
    Public Property EmploymentEnd As Nullable(Of Date)
    Public Property EmploymentStart As Nullable(Of Date)
    Public Property Gender As Boolean
    Public Property IsDeleted As Boolean
    Public Property State As Beschäftigungsstatus
    ''' <summary>
    ''' The Default ids are non-nullable Guids, so an unset default holds Guid.Empty rather than
    ''' Nothing.
    ''' </summary>
    Public Property DefaultBusiness As Guid
    Public Property BusinessColor As Integer
    Public Property BusinessName As String
    Public Property BusinessShortname As String
    Public Property BusinessSortId As Integer
    Public Property CompanyId As Guid
    Public Property CompanyName As String
    Public Property DefaultDepartment As Guid
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentShortname As String
    Public Property DepartmentSortId As Integer
    Public Property DefaultActivity As Guid
    Public Property ActivityColor As Integer
    Public Property ActivityShortname As String
    Public Property ActivitySortId As Integer
    Public Property DefaultWorkplace As Guid
    Public Property WorkplaceColor As Integer
    Public Property WorkplaceShortname As String
    Public Property WorkplaceSortId As Integer
    Public Property DefaultHourlyCosts As Double
    ''' <summary>
    ''' Nothing here keeps MonthlyHoursContract at or below MonthlyHoursMax; any such rule must be
    ''' checked by the code that fills these values.
    ''' </summary>
    Public Property MonthlyHoursContract As Double
    Public Property MonthlyHoursMax As Double
    Public Property WeeklyHoursContract As Double
End Class
End Namespace
