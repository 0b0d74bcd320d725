' Carries filter state without logic: a set of employment Guids and the selected employment,
' customer and customer address Guids.
Imports ExtensionMethods

Namespace Addresses
Public Class AddressFilter
    Public Property Employments As IEnumerable(Of Guid)
    Public Property SelectedEmployment As Guid
    Public Property SelectedCustomer As Guid

    Public Property SelectedCustomerAddress As Guid
End Class
End Namespace
