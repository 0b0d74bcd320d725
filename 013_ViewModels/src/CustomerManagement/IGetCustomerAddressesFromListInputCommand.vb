' Builds new CustomerAddress entries for a customer from list input, given sequences of Category
' and Group values.
Imports System.Collections.Generic
Imports Models.CustomerManagement
Imports Models.Common

Namespace CustomerManagement
    Public Interface IGetCustomerAddressesFromListInputCommand

        Function GetNewAddresses(customerUID As Guid, categories As IEnumerable(Of Category), groups As IEnumerable(Of Group)) As IEnumerable(Of CustomerAddress)

    End Interface
End Namespace
