' Holds one customer with the article IDs linked to it and an optional state given by ID, icon
' bytes and name.
Namespace Analysis.ContractCustomers
Public Class Customer
    Public Property CustomerUID As Guid
    Public Property Name As String
    Public Property Articles As IEnumerable(Of Guid)
    Public Property StateUID As Guid?
    Public Property StateIcon As Byte()
    Public Property StateName As String
End Class
End Namespace
