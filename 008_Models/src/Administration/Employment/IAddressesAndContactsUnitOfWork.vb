' Exposes three repositories for editing an employee: the employee record, its addresses and its
' contacts. Each is a ReadOnly property, so a holder cannot replace them.
Namespace Administration.Employment
    Public Interface IAddressesAndContactsUnitOfWork
        ReadOnly Property EditEmployee As EmployeesAdministration.Employee.IEmployeeRepository
        ReadOnly Property EditEmployeeAddresses As EmployeesAdministration.Employee.IAddressRepository
        ReadOnly Property EditEmployeeContacts As EmployeesAdministration.Employee.IContactRepository
    End Interface
End Namespace
