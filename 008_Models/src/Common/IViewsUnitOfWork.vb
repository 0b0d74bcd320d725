' Pairs views with the business and department repositories and declares ClearChanges and
' SaveChanges on the unit itself.
Imports Models.Common
Imports Models.Assignment

Namespace Common
    Public Interface IViewsUnitOfWork
        ReadOnly Property Businesses As IBusinessesRepository
        ReadOnly Property Departments As IDepartmentsRepository
        ReadOnly Property Views As IViewsRepository
        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
