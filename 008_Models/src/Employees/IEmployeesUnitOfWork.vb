' Gathers the repositories used by employee code into one unit of work, drawing on several
' namespaces. Absences, contracts, presence lists, required times, time summaries and worktimes
' come from this namespace. Contacts come from EmployeesAdministration.Employee, and communication
' channels and list role assignments from Employments. Holidays and views come from Common, and
' posts from Posts. Plans are a read-only generic repository keyed by Guid. ClearChanges and
' SaveChanges are declared on the unit of work itself.
Imports System.Linq.Expressions
Imports Models.Repositories
Imports Models.EmployeesAdministration
Imports Models.EmployeesAdministration.Employee
Imports Models.Assignment
Imports Models.EmploymentRights

Namespace Employees
Public Interface IEmployeesUnitOfWork
    ReadOnly Property Absences() As IAbsencesRepository
    ReadOnly Property Businesses() As IBusinessesRepository
    ReadOnly Property CommunicationChannels() As Employments.IEmploymentCommunicationChannelsRepository
    ReadOnly Property Contacts() As IContactRepository
    ReadOnly Property Contracts() As IContractsRepository
    ReadOnly Property Departments() As IDepartmentsRepository
    ReadOnly Property Employments() As IEmploymentsRepository
    ReadOnly Property Holidays() As Common.IHolidaysRepository
    ReadOnly Property ListRoleAssignments() As Employments.IListRoleAssignmentsRepository
    ReadOnly Property LoginCodes() As ILoginCodesRepository
    ReadOnly Property Plans() As IGenericReadOnlyRepository(Of Plan, Guid)
    ReadOnly Property PresenceLists() As IPresenceListRepository
    ReadOnly Property RequiredTimes() As IRequiredTimesRepository
    ReadOnly Property TimeAccounts() As TimeAccountsRepository.ITimeAccountsRepository
    ReadOnly Property TimeSummaries() As IEmployeeTimeSummariesRepository
    ReadOnly Property Views() As Common.IViewsRepository
    ReadOnly Property Worktimes() As IWorktimesRepository
    ReadOnly Property Posts() As Posts.IPostsRepository

    Sub ClearChanges()
    Sub SaveChanges()
End Interface
End Namespace
