' Groups six repositories (tasks, employments, customers, customer projects, events and sprints)
' behind ILinkObjectsUnitOfWork so that callers reach them all through one object. The constructor
' creates each repository once and passes every one of them the same context factory. The
' read-only properties then return those stored instances as their interface types, so repeated
' reads of a property give back the same repository object.
Imports Lorvator
Imports Models.TaskManagement
Imports Models.Employees
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Events
Imports Repositories.TaskManagement
Imports Repositories.Employees
Imports Repositories.CustomerManagement
Imports Repositories.Events
Namespace Common
Public Class SelectObjectLinkRepository
    Implements ILinkObjectsUnitOfWork

    ''' <summary>
    ''' These fields are assigned only in the constructor, so each property returns the same
    ''' instance for the lifetime of this object.
    ''' </summary>
    Private _tasks As TasksRepository
    Private _employments As EmploymentsRepository
    Private _customer As CustomersRepository
    Private _customerProjects As CustomerProjectsRepository
    Private _events As EventsRepository
    Private _sprints As SprintsRepository

    Public ReadOnly Property Tasks As ITasksRepository Implements ILinkObjectsUnitOfWork.Tasks
        Get
            Return _tasks
        End Get
    End Property

    Public ReadOnly Property Employments As IEmploymentsRepository Implements ILinkObjectsUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property Customer As ICustomersRepository Implements ILinkObjectsUnitOfWork.Customer
        Get
            Return _customer
        End Get
    End Property

    Public ReadOnly Property CustomerProjects As ICustomerProjectRepository Implements ILinkObjectsUnitOfWork.CustomerProjects
        Get
            Return _customerProjects
        End Get
    End Property

    Public ReadOnly Property Events As IEventsRepository Implements ILinkObjectsUnitOfWork.Events
        Get
            Return _events
        End Get
    End Property

    Public ReadOnly Property Sprints As ISprintsRepository Implements ILinkObjectsUnitOfWork.Sprints
        Get
            Return _sprints
        End Get
    End Property

    ''' <summary>
    ''' A null factory is rejected before any repository is built, so a partly initialised instance
    ''' is never produced.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If

        _tasks = New TasksRepository(contextFactory)
        _employments = New EmploymentsRepository(contextFactory)
        _customer = New CustomersRepository(contextFactory)
        _customerProjects = New CustomerProjectsRepository(contextFactory)
        _events = New EventsRepository(contextFactory)
        _sprints = New SprintsRepository(contextFactory)
    End Sub
End Class
End Namespace
