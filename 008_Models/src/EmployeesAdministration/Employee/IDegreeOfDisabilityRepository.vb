' Declares add, delete and change marking for disability degrees, ClearChanges and SaveChanges,
' and listing one employee's degrees.
Namespace EmployeesAdministration.Employee
Public Interface IDegreeOfDisabilityRepository

    Sub Add(ByVal degreeOfDisability As DegreeOfDisability)
    Sub Delete(ByVal degreeOfDisability As DegreeOfDisability)

    Sub MarkAsChanged(ByVal degreeOfDisability As DegreeOfDisability)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeeDegreesOfDisability(ByVal employeeUID As Guid) As IEnumerable(Of DegreeOfDisability)
End Interface
End Namespace
