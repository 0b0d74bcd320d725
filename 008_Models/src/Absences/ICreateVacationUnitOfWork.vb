' Bundles the absence and holiday repositories behind one unit of work.
Namespace Absences
    Public Interface ICreateVacationUnitOfWork
        ReadOnly Property Absences As Employees.IAbsencesRepository
        ReadOnly Property Holidays As Common.IHolidaysRepository
    End Interface
End Namespace
