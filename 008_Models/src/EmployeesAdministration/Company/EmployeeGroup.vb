' Holds an employee group record with a GUID key, numeric Id, title, short name, sort position,
' Integer colour and a Storno deletion flag.
Namespace EmployeesAdministration.Company
    Public Class EmployeeGroup
        Public Property EmployeeGroupUID As Guid
        Public Property Id As Integer
        Public Property Title As String
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Color As Integer
        Public property Storno as Boolean
    End Class
End Namespace
