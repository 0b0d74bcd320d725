' Picks an employee Address, the type aliased in the imports; the AddressFilter argument is
' optional and defaults to Nothing.
Imports Models.Addresses
Imports Address = Models.EmployeesAdministration.Employee.Address

Namespace Addresses
    Public Interface ISelectAddressCommand

        Function GetAddress(Optional Filter As AddressFilter = Nothing) As Address

    End Interface
End Namespace
