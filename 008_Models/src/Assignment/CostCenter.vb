' Names a cost center and lists the business IDs linked to it.
Namespace Assignment
Public Class CostCenter
    Public Property Id As Guid
    Public Property BusinessIds As IEnumerable(Of Guid)
    Public Property Name As String
End Class
End Namespace
