' Declares add, delete and change marking for contacts, with ClearChanges and SaveChanges.
' Contacts can be listed for one employee or for many. A default contact can be set, with a
' Boolean result.
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IContactRepository

    Sub Add(ByVal contact As Contact)
    Sub Delete(ByVal contact As Contact)

    Sub MarkAsChanged(ByVal contact As Contact)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeeContacts(ByVal employeeUID As Guid) As IEnumerable(Of Contact)
    Function GetEmployeeContacts(ByVal employeeUIDs As IEnumerable(Of Guid)) As IList(Of Contact)

    Function SetAsNewDefaultContact(employeeUID As Guid, contact As Contact) As Boolean
End Interface
End Namespace
