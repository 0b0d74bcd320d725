' Declares add, delete and change marking for photos, ClearChanges and SaveChanges, and an
' asynchronous lookup that yields one Photo for an employee.
Imports System.Threading.Tasks
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IPhotoRepository

    Sub Add(ByVal photo As Photo)

    Sub Delete(ByVal photo As Photo)

    Sub MarkAsChanged(ByVal photo As Photo)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeePhotos(employeeUID As Guid) As Task(Of Photo)
End Interface
End Namespace
