' Gathers the employment-related repositories behind one interface and saves their pending changes
' together. All eighteen repositories are built from the same context factory given to the
' constructor, and each read-only property hands one out as its interface type. Nine of them are
' writable: SaveChanges creates one new context, opens its connection, lets each of the nine write
' its pending changes into that context, commits with a single context.SaveChanges, and then calls
' ClearChanges. The other nine are only exposed and are neither saved nor cleared here.
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment
Imports Models.Common
Imports Models.EmploymentRights
Imports Models.Employments
Imports Models.Employments.EmployeesExtensions
Imports Models.Repositories
Imports Repositories.Assignments
Imports Repositories.Common

Namespace Employments

    Public Class EmploymentsUnitOfWork
        Implements IEmploymentsUnitOfWork

        ''' <summary>
        ''' Each repository field is set once in the constructor and never reassigned in this class.
        ''' Every property therefore returns the same instance for the life of this object, so
        ''' pending changes stay in it until SaveChanges or ClearChanges.
        ''' </summary>
        Private _activities As ActivitiesRepository
        Private _addresses As EmployeeAddressRepository
        Private _businesses As BusinessesRepository
        Private _categories As CategoriesRepository
        Private _companies As CompaniesRepository
        Private _contacts As EmployeeContactRepository
        Private _defaultRoleAssignments As DefaultRoleAssignmentsRepository
        Private _departments As DepartmentsRepository
        Private _employees As EmployeesRepository
        Private _employmentGroups As EmploymentGroupsRepository
        Private _employmentRights As EmploymentRightsRepository
        Private _employments As EmploymentsRepository
        Private _groups As GroupsRepository
        Private _roleAssignments As EmployeeRoleAssignmentsRepository
        Private _roles As EmployeeRolesRepository
        Private _privileges As EmployeeRolePrivilegesRepository
        Private _types As TypesRepository
        Private _workplaces As WorkplacesRepository
        ''' <summary>
        ''' Kept so that SaveChanges can create a fresh context for each save rather than holding
        ''' one open for the life of this object.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Checked before any repository is built, so a null factory fails at once instead of
            ' being passed to eighteen constructors.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory

            ' Every repository receives the factory itself, not a context instance; the only
            ' shared context is the one SaveChanges passes to the writable repositories.
            _activities = New ActivitiesRepository(contextFactory)
            _addresses = New EmployeeAddressRepository(contextFactory)
            _businesses = New BusinessesRepository(contextFactory)
            _categories = New CategoriesRepository(contextFactory)
            _companies = New CompaniesRepository(contextFactory)
            _contacts = New EmployeeContactRepository(contextFactory)
            _defaultRoleAssignments = New DefaultRoleAssignmentsRepository(contextFactory)
            _departments = New DepartmentsRepository(contextFactory)
            _employees = New EmployeesRepository(contextFactory)
            _employmentGroups = New EmploymentGroupsRepository(contextFactory)
            _employmentRights = New EmploymentRightsRepository(contextFactory)
            _employments = New EmploymentsRepository(contextFactory)
            _groups = New GroupsRepository(contextFactory)
            _privileges = New EmployeeRolePrivilegesRepository(contextFactory)
            _roleAssignments = New EmployeeRoleAssignmentsRepository(contextFactory)
            _roles = New EmployeeRolesRepository(contextFactory)
            _types = New TypesRepository(contextFactory)
            _workplaces = New WorkplacesRepository(contextFactory)
        End Sub

        ''' <summary>
        ''' Read-only and keyed by Guid; this repository takes no part in ClearChanges or
        ''' SaveChanges.
        ''' </summary>
        Public ReadOnly Property Activities As IGenericReadOnlyRepository(Of Activity, Guid) Implements IEmploymentsUnitOfWork.Activities
            Get
                Return _activities
            End Get
        End Property

        Public ReadOnly Property Addresses As Models.EmployeesAdministration.Employee.IAddressRepository Implements IEmploymentsUnitOfWork.Addresses
            Get
                Return _addresses
            End Get
        End Property

        Public ReadOnly Property Businesses As IBusinessesRepository Implements IEmploymentsUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property

        Public ReadOnly Property Categories As ICategoriesRepository Implements IEmploymentsUnitOfWork.Categories
            Get
                Return _categories
            End Get
        End Property

        Public ReadOnly Property Companies As ICompaniesRepository Implements IEmploymentsUnitOfWork.Companies
            Get
                Return _companies
            End Get
        End Property

        Public ReadOnly Property Contacts As Models.EmployeesAdministration.Employee.IContactRepository Implements IEmploymentsUnitOfWork.Contacts
            Get
                Return _contacts
            End Get
        End Property

        ''' <summary>
        ''' One of the nine writable repositories, so its pending changes are written and cleared
        ''' with the others.
        ''' </summary>
        Public ReadOnly Property DefaultRoleAssignments As IDefaultAssignmentsRepository Implements IEmploymentsUnitOfWork.DefaultRoleAssignments
            Get
                Return _defaultRoleAssignments
            End Get
        End Property

        Public ReadOnly Property Departments As IDepartmentsRepository Implements IEmploymentsUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly
        ''' .
        ''' </summary>
        ''' <value>
        ''' The employees.
        ''' </value>
        Public ReadOnly Property Employees As IGenericRepository(Of Employee) Implements IEmploymentsUnitOfWork.Employees
            Get
                Return _employees
            End Get
        End Property

        Public ReadOnly Property EmploymentGroups As IEmploymentGroupsRepository Implements IEmploymentsUnitOfWork.EmploymentGroups
            Get
                Return _employmentGroups
            End Get
        End Property

        Public ReadOnly Property EmploymentRights As IEmploymentRightsRepository Implements IEmploymentsUnitOfWork.EmploymentRights
            Get
                Return _employmentRights
            End Get
        End Property

        ''' <summary>
        ''' Writable like Employees; its changes go into the same context and commit in the same
        ''' call as the rest.
        ''' </summary>
        Public ReadOnly Property Employments As IGenericRepository(Of Employment) Implements IEmploymentsUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property

        Public ReadOnly Property Groups As IGroupsRepository Implements IEmploymentsUnitOfWork.Groups
            Get
                Return _groups
            End Get
        End Property

        Public ReadOnly Property RoleAssignments As IGenericRepository(Of EmployeeRoleAssignment) Implements IEmploymentsUnitOfWork.RoleAssignments
            Get
                Return _roleAssignments
            End Get
        End Property

        Public ReadOnly Property Roles As IGenericRepository(Of EmployeeRole) Implements IEmploymentsUnitOfWork.Roles
            Get
                Return _roles
            End Get
        End Property

        Public ReadOnly Property RolePrivileges As IGenericRepository(Of EmployeeRolePrivilege) Implements IEmploymentsUnitOfWork.RolePrivileges
            Get
                Return _privileges
            End Get
        End Property

        Public ReadOnly Property Types As ITypesRepository Implements IEmploymentsUnitOfWork.Types
            Get
                Return _types
            End Get
        End Property

        ''' <summary>
        ''' Read-only like Activities, so nothing done through it is persisted by SaveChanges.
        ''' </summary>
        Public ReadOnly Property Workplaces As IGenericReadOnlyRepository(Of Workplace, Guid) Implements IEmploymentsUnitOfWork.Workplaces
            Get
                Return _workplaces
            End Get
        End Property

        ''' <summary>
        ''' Drops pending changes only in the nine writable repositories saved below; read-only
        ''' repositories are skipped. SaveChanges calls this after a successful commit, and callers
        ''' can call it directly to abandon unsaved work.
        ''' </summary>
        Public Sub ClearChanges() Implements IEmploymentsUnitOfWork.ClearChanges
            _addresses.ClearChanges()
            _contacts.ClearChanges()
            _defaultRoleAssignments.ClearChanges()
            _employees.ClearChanges()
            _employmentRights.ClearChanges()
            _employments.ClearChanges()
            _privileges.ClearChanges()
            _roleAssignments.ClearChanges()
            _roles.ClearChanges()
        End Sub

        Public Sub SaveChanges() Implements IEmploymentsUnitOfWork.SaveChanges
            ' The Using block disposes the context even if a step throws. In that case
            ' ClearChanges is not reached, so pending changes stay in the repositories and can be
            ' saved again or cleared.
            Using context = _contextFactory()
                ' The connection is opened by hand so that it stays open across all the repository
                ' calls and the final commit. Entity Framework leaves a connection it did not open
                ' itself for the caller to close, which happens when the context is disposed.
                context.Database.Connection.Open()
                ' Each writable repository gets the same context, so all their changes are tracked
                ' together and committed by the single call below.
                _addresses.SaveChanges(context)
                _contacts.SaveChanges(context)
                _defaultRoleAssignments.SaveChanges(context)
                _employees.SaveChanges(context)
                _employmentRights.SaveChanges(context)
                _employments.SaveChanges(context)
                _privileges.SaveChanges(context)
                _roleAssignments.SaveChanges(context)
                _roles.SaveChanges(context)
                ' One SaveChanges commits everything tracked by this context. Entity Framework
                ' wraps it in one transaction, so a failure leaves none of the nine repositories'
                ' changes stored.
                context.SaveChanges()
                ' Clearing runs only after the commit has succeeded, so changes that are already
                ' stored are not written a second time on the next save.
                ClearChanges()
            End Using
        End Sub

    End Class

End Namespace
