' Declares add, delete and change marking for addresses, with ClearChanges and SaveChanges.
' Addresses can be listed for one employee or all at once. An employee's default address can be
' set, with a Boolean result.
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IAddressRepository

    Sub Add(ByVal address As Address)
    Sub Delete(ByVal address As Address)

    Sub MarkAsChanged(ByVal address As Address)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeeAddresses(ByVal employeeUID As Guid) As IEnumerable(Of Address)
    Function GetAllAddresses() As IEnumerable(Of Address)

    Function SetAsNewDefaultAddress(employeeUID As Guid, addressUID As Guid) As Boolean
End Interface
End Namespace
