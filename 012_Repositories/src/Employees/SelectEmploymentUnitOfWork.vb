' Groups six repositories behind the ISelectEmploymentUnitOfWork interface so that callers reach
' them through one object. The constructor builds every repository from the same context factory
' delegate. The read-only properties then hand back those instances typed as their interfaces.
Imports Models.Employees
Namespace Employees
Public Class SelectEmploymentUnitOfWork
    Implements ISelectEmploymentUnitOfWork
    ''' <summary>
    ''' Held as concrete repository types but assigned only in the constructor, so each property
    ''' returns the same instance on every call.
    ''' </summary>
    Private _employments As EmploymentsRepository
    Private _businesses As Repositories.Assignments.BusinessesRepository
    Private _departments As Repositories.Assignments.DepartmentsRepository
    Private _teams As Repositories.Organization.TeamsRepository
    Private _meetings As Repositories.Assignments.MeetingsRepository
    Private _projects As Repositories.CustomerManagement.ListProjectsRepository

    Public ReadOnly Property Employments As IEmploymentsRepository Implements ISelectEmploymentUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements ISelectEmploymentUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements ISelectEmploymentUnitOfWork.Departments
        Get
            Return _departments
        End Get
    End Property

    Public ReadOnly Property Teams As Models.Organization.ITeamsRepository Implements ISelectEmploymentUnitOfWork.Teams
        Get
            Return _teams
        End Get
    End Property

    Public ReadOnly Property Meetings As Models.Assignment.IMeetingsRepository Implements ISelectEmploymentUnitOfWork.Meetings
        Get
            Return _meetings
        End Get
    End Property

    ''' <summary>
    ''' The CustomerProjects name is backed by the _projects field, a list-projects repository.
    ''' </summary>
    Public ReadOnly Property CustomerProjects As Models.CustomerManagement.IListProjectsRepository Implements ISelectEmploymentUnitOfWork.CustomerProjects
        Get
            Return _projects
        End Get
    End Property

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        ' The guard runs before any repository is created, so a null factory throws immediately
        ' instead of leaving some repositories built and others missing.
        If (contextFactory Is Nothing) Then Throw New ArgumentNullException("contextFactory")
        ' Each repository receives the delegate itself, not a context produced by it.
        _employments = New EmploymentsRepository(contextFactory)
        _businesses = New Repositories.Assignments.BusinessesRepository(contextFactory)
        _departments = New Repositories.Assignments.DepartmentsRepository(contextFactory)
        _teams = New Repositories.Organization.TeamsRepository(contextFactory)
        _meetings = New Repositories.Assignments.MeetingsRepository(contextFactory)
        _projects = New Repositories.CustomerManagement.ListProjectsRepository(contextFactory)
    End Sub
End Class
End Namespace
