' Groups the employments repository with repositories for businesses, departments, teams, meetings
' and customer projects. These match the EmploymentSourceTyp members.
Imports Models.Assignment
Imports Models.CustomerManagement
Imports Models.Organization

Namespace Employees

Public Interface ISelectEmploymentUnitOfWork

    ReadOnly Property Employments() As IEmploymentsRepository
    ReadOnly Property Businesses() As IBusinessesRepository
    ReadOnly Property Departments() As IDepartmentsRepository
    ReadOnly Property Teams() As ITeamsRepository
    ReadOnly Property Meetings() As IMeetingsRepository
    ReadOnly Property CustomerProjects() As IListProjectsRepository

End Interface
End Namespace
