' A plain record of an employment's login code, name, web password, optional user link and active
' flag.
Imports HumanResourcesEnums

Namespace Employees
Public Class LoginCode

    Public Property Id As Guid

    Public Property EmploymentId As Guid

    Public Property IsActive As Boolean

    Public Property LoginCode As String

    Public Property LoginName As String

    Public Property Type As LoginCodeGültigkeitsbereiche

    Public Property WebPassword As String

    Public Property UserId As Nullable(Of Guid)

    Public Property Username As String
End Class
End Namespace
