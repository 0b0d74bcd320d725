' Groups the absence and employment repositories that copying absences works against.
Imports Models.Common.Collections

Namespace Absences
    Public Interface ICopyAbsencesUnitOfWork
        ReadOnly Property Absences As Employees.IAbsencesRepository
        ReadOnly Property Employments As Employees.IEmploymentsRepository
    End Interface
End Namespace
