' Groups four assignment repositories (businesses, departments, activities and companies), each
' exposed as a read-only property.
Namespace Assignment
    Public Interface IAssignmentUnitOfWork
        ReadOnly Property Businesses As IBusinessesRepository
        ReadOnly Property Departments As IDepartmentsRepository
        ReadOnly Property Activities As IActivitiesRepository
        ReadOnly Property Companies As ICompaniesRepository
    End Interface
End Namespace
