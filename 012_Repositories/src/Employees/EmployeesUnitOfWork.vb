' Builds the employee-data repositories from a single context factory and coordinates their
' saving. The constructor hands the same factory to each of eighteen repositories, and the
' interface properties expose them to callers. SaveChanges opens one new context and passes it to
' five of those repositories (list roles, login codes, views, worktimes, posts) in a fixed order.
' It then commits that context and tells the same five to discard their local data. ClearChanges
' can also be called on its own to drop pending data without saving.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employee
Imports Repositories.Posts
Imports Repositories.TimeAccounts

Namespace Employees
Public Class EmployeesUnitOfWork
    Implements Models.Employees.IEmployeesUnitOfWork


    ''' <summary>
    ''' Each backing field is assigned only in the constructor, so every property returns the same
    ''' repository instance for the whole life of this unit of work.
    ''' </summary>
    Private _absences As AbsencesRepository
    Public ReadOnly Property Absences As Models.Employees.IAbsencesRepository Implements Models.Employees.IEmployeesUnitOfWork.Absences
        Get
            Return _absences
        End Get
    End Property

    Private _businesses As Assignments.BusinessesRepository
    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements Models.Employees.IEmployeesUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    Private _contacts As EmployeeContactRepository
    Public ReadOnly Property Contacts As IContactRepository Implements Models.Employees.IEmployeesUnitOfWork.Contacts
        Get
            Return _contacts
        End Get
    End Property

    Private _contracts As ContractsRepository
    Public ReadOnly Property Contracts As Models.Employees.IContractsRepository Implements Models.Employees.IEmployeesUnitOfWork.Contracts
        Get
            Return _contracts
        End Get
    End Property

    Private _departments As Assignments.DepartmentsRepository
    Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements Models.Employees.IEmployeesUnitOfWork.Departments
        Get
            Return _departments
        End Get
    End Property

    Private _employments As EmploymentsRepository
    Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements Models.Employees.IEmployeesUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Private _holidays As Common.HolidaysRepository
    Public ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements Models.Employees.IEmployeesUnitOfWork.Holidays
        Get
            Return _holidays
        End Get
    End Property

    Private _loginCodes As LoginCodesRepository
    Public ReadOnly Property LoginCodes As Models.Employees.ILoginCodesRepository Implements Models.Employees.IEmployeesUnitOfWork.LoginCodes
        Get
            Return _loginCodes
        End Get
    End Property

    ''' <summary>
    ''' Plans is exposed only through a generic read-only interface keyed by Guid, and it takes no
    ''' part in SaveChanges or ClearChanges.
    ''' </summary>
    Private _plans As PlansRepository
    Public ReadOnly Property Plans As Models.Repositories.IGenericReadOnlyRepository(Of Models.Employees.Plan, Guid) Implements Models.Employees.IEmployeesUnitOfWork.Plans
        Get
            Return _plans
        End Get
    End Property

    Private _presenceLists As PresenceListRepository
    Public ReadOnly Property PresenceLists As Models.Employees.IPresenceListRepository Implements Models.Employees.IEmployeesUnitOfWork.PresenceLists
        Get
            Return _presenceLists
        End Get
    End Property

    Private _requiredTimes As RequiredTimesRepository
    Public ReadOnly Property RequiredTimes As Models.Employees.IRequiredTimesRepository Implements Models.Employees.IEmployeesUnitOfWork.RequiredTimes
        Get
            Return _requiredTimes
        End Get
    End Property

    Private _timeAccounts As TimeAccounts.TimeAccountsRepository
    Public ReadOnly Property TimeAccounts As Models.TimeAccountsRepository.ITimeAccountsRepository Implements Models.Employees.IEmployeesUnitOfWork.TimeAccounts
        Get
            Return _timeAccounts
        End Get
    End Property

    Private _timeSummaries As EmployeeTimeSummariesRepository
    Public ReadOnly Property TimeSummaries As Models.Employees.IEmployeeTimeSummariesRepository Implements Models.Employees.IEmployeesUnitOfWork.TimeSummaries
        Get
            Return _timeSummaries
        End Get
    End Property

    Private _views As Common.ViewsRepository
    Public ReadOnly Property Views As Models.Common.IViewsRepository Implements Models.Employees.IEmployeesUnitOfWork.Views
        Get
            Return _views
        End Get
    End Property

    Private _worktimes As WorktimesRepository
    Public ReadOnly Property Worktimes As Models.Employees.IWorktimesRepository Implements Models.Employees.IEmployeesUnitOfWork.Worktimes
        Get
            Return _worktimes
        End Get
    End Property

    Private _listRoles As Employments.ListRoleAssignmentsRepository
    Public ReadOnly Property ListRoleAssignments As Models.Employments.IListRoleAssignmentsRepository Implements Models.Employees.IEmployeesUnitOfWork.ListRoleAssignments
        Get
            Return _listRoles
        End Get
    End Property

    Private _communicationChannels As Employments.CommunicationChannelsRepository
    Public ReadOnly Property CommunicationChannels As Models.Employments.IEmploymentCommunicationChannelsRepository Implements Models.Employees.IEmployeesUnitOfWork.CommunicationChannels
        Get
            Return _communicationChannels
        End Get
    End Property

    Private _posts As PostsRepository
    Public ReadOnly Property Posts As Models.Posts.IPostsRepository Implements Models.Employees.IEmployeesUnitOfWork.Posts
        Get
            Return _posts
        End Get
    End Property

    ''' <summary>
    ''' The factory is kept so that each SaveChanges call can create its own short-lived context
    ''' instead of holding one open between calls.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))

        ' The null check runs before any field is set, so a failed construction never leaves a
        ' partly built unit of work.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory

        ' Every repository receives the factory itself rather than a shared context instance.
        _absences = New AbsencesRepository(contextFactory)
        _businesses = New Assignments.BusinessesRepository(contextFactory)
        _communicationChannels = New Employments.CommunicationChannelsRepository(contextFactory)
        _contacts = New EmployeeContactRepository(contextFactory)
        _contracts = New ContractsRepository(contextFactory)
        _departments = New Assignments.DepartmentsRepository(contextFactory)
        _employments = New EmploymentsRepository(contextFactory)
        _holidays = New Common.HolidaysRepository(contextFactory)
        _listRoles = New Employments.ListRoleAssignmentsRepository(contextFactory)
        _loginCodes = New LoginCodesRepository(contextFactory)
        _plans = New PlansRepository(contextFactory)
        _presenceLists = New PresenceListRepository(contextFactory)
        _requiredTimes = New RequiredTimesRepository(contextFactory)
        _timeAccounts = New TimeAccounts.TimeAccountsRepository(contextFactory)
        _timeSummaries = New EmployeeTimeSummariesRepository(contextFactory)
        _views = New Common.ViewsRepository(contextFactory)
        _worktimes = New WorktimesRepository(contextFactory)
        _posts = New PostsRepository(contextFactory)
    End Sub


    ''' <summary>
    ''' Opens a fresh context and passes it to the five repositories that take part in saving. It
    ''' then commits the context and clears their local data. If anything throws, the Using block
    ''' still disposes the context, but ClearChanges is skipped, so the repositories keep their
    ''' local data for a later attempt.
    ''' </summary>
    Public Sub SaveChanges() Implements Models.Employees.IEmployeesUnitOfWork.SaveChanges

        Using context As Lorvator.DataModels.HumanResources.Entities = _contextFactory()
            ' In Entity Framework, opening the connection explicitly keeps it open until the
            ' context is disposed. All five repository calls and the final commit therefore run
            ' over one connection instead of reopening it for each operation.
            context.Database.Connection.Open()

            ' The repositories write into the shared context in this order; nothing reaches the
            ' database until the context's own SaveChanges below.
            _listRoles.SaveChanges(context)
            _loginCodes.SaveChanges(context)
            _views.SaveChanges(context)
            _worktimes.SaveChanges(context)
            _posts.SaveChanges(context)

            ' Commits everything the repositories placed in the context. Only after this returns
            ' without error are the repositories' local changes cleared.
            context.SaveChanges()

            ' Remove local data.
            ClearChanges()
        End Using

    End Sub

    ''' <summary>
    ''' Tells the same five repositories, in the same order as SaveChanges, to drop their local
    ''' data. Calling it without SaveChanges discards any unsaved changes in them.
    ''' </summary>
    Public Sub ClearChanges() Implements Models.Employees.IEmployeesUnitOfWork.ClearChanges

        _listRoles.ClearChanges()
        _loginCodes.ClearChanges()
        _views.ClearChanges()
        _worktimes.ClearChanges()
        _posts.ClearChanges()

    End Sub


End Class
End Namespace
