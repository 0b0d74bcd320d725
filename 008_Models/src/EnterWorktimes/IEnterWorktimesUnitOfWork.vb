' Groups the repositories for entering worktimes: worktimes and usabilities from Employees, and
' the events repository. Alongside them are businesses, departments, activities, workplaces and
' employments. It declares no save or clear calls of its own.
Imports Models.Employees
Imports Models.Assignment
Imports Models.Events

Namespace EnterWorktimes

Public Interface IEnterWorktimesUnitOfWork

    ReadOnly Property Worktimes() As IWorktimesRepository
    ReadOnly Property Businesses() As IBusinessesRepository
    ReadOnly Property Department() As IDepartmentsRepository
    ReadOnly Property Activities() As IActivitiesRepository
    ReadOnly Property Workplaces() As IWorkplacesRepository
    ReadOnly Property Events() As IEventsRepository
    ReadOnly Property Employments() As IEmploymentsRepository
    ReadOnly Property EmploymentUsabilities() As IEmploymentUsabilitiesRepository

End Interface

End Namespace
