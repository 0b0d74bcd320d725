' Declares add, delete and change marking, ClearChanges and SaveChanges for employees. An employee
' is fetched by its own id or by an employment id.
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IEmployeeRepository
    Sub Add(ByVal employee As Employee)
    Sub Delete(ByVal employee As Employee)
    Sub MarkAsChanged(ByVal employee As Employee)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployee(ByVal employeeUID As Guid) As Employee
    Function GetEmployeeByEmploymentId(ByVal employmentId As Guid) As Employee
End Interface
End Namespace
