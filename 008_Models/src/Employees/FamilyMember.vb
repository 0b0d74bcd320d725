' Describes one family member of an employee, linked through EmployeeUID, with contact data, a
' notification level and optional type and state links that carry their names and icons.
Namespace Employees
Public Class FamilyMember
    Public Property FamilyMemberUID As Guid
    Public Property EmployeeUID As Guid
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Nickname As String
    Public Property Profession As String
    Public Property Note As String
    Public Property Telefone1 As String
    Public Property Telefone2 As String
    Public Property Email As String
    Public Property NotificationLevel As HumanResourcesEnums.FamilienBenachrichtigungslevel
    Public Property Birthday As Nullable(Of Date)
    ''' <summary>
    ''' Age is stored separately and is not computed from Birthday here, so the two can disagree.
    ''' </summary>
    Public Property Age As Nullable(Of Integer)
    Public Property TypeUID As Nullable(Of Guid)
    Public Property TypeName As String
    Public Property TypeIcon As Byte()
    Public Property StateUID As Nullable(Of Guid)
    Public Property StateName As String
    Public Property StateIcon As Byte()
End Class
End Namespace
