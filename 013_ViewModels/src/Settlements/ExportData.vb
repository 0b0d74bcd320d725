' Carries one row of exportable data, pairing an employment and its staff details with a model
' result's amount, factor and wage information, plus a selection flag.
Imports HumanResourcesEnums

Namespace Settlements
Public Class ExportData

    Public Property EmploymentId As Guid

    Public Property EmploymentCategory As MitarbeiterKategorie

    Public Property EmploymentGroupName As String

    Public Property FirstName As String

    Public Property LastName As String

    Public Property StaffId As Integer

    Public Property EmployeeExternalId As String

    Public Property ModelResultId As Guid

    Public Property Amount As Decimal

    Public Property Factor As Single

    ''' <summary>
    ''' Set by the caller; nothing here derives it from Amount and Factor.
    ''' </summary>
    Public Property FactoredValue As Decimal

    Public Property ModelName As String

    Public Property WageKey As Integer

    Public Property WageName As String

    Public Property BusinessName As String

    Public Property DepartmentName As String

    Public Property IsSelected As Boolean

End Class
End Namespace
