' Holds one cost center record with a GUID key, numeric Id, title, short name, sort position,
' Integer colour, an optional external Id and a Storno flag.
Namespace EmployeesAdministration.Company
    Public Class CostCenter
        Public Property CostCenterUID As Guid
        Public Property Id As Integer
        Public Property Title As String
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Color As Integer

        Public Property ExternalId As Integer?
        Public property Storno as Boolean
    End Class
End Namespace
