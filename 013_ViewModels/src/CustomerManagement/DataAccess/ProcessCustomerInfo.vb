' Holds a customer's unique identifier, name, address name and project name as plain public
' fields.
Namespace CustomerManagement.DataAccess
Public Class ProcessCustomerInfo
    Public CustomerUID As Guid
    Public CustomerName As String
    Public CustomerAddressName As String
    Public CustomerProjectName As String
End Class
End Namespace
