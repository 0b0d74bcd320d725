' Gathers the repositories that the employee portal works with into one unit of work. Absences,
' tasks, task histories and wishes are generic repositories. Privileges, plans, wish types and
' worktimes are read-only ones, and the last three are keyed by Guid. Employments, holidays,
' messages, message receivers and time accounts use dedicated interfaces. ClearChanges and
' SaveChanges are declared on the unit of work itself.
Imports Models.Repositories
Imports Models.EmploymentRights

Namespace EmployeePortal

Public Interface IEmployeePortalUnitOfWork
    ReadOnly Property Absences() As IGenericRepository(Of Absence)
    ReadOnly Property EmployeePrivileges() As IGenericReadOnlyRepository(Of EmployeePrivilege)
    ReadOnly Property Employments() As IEmploymentsRepository
    ReadOnly Property Holidays() As Common.IHolidaysRepository
    ReadOnly Property Plans() As IGenericReadOnlyRepository(Of Plan, Guid)
    ReadOnly Property Messages() As IMessagesRepository
    ReadOnly Property MessageReceivers() As IMessageReceiversRepository
    ReadOnly Property Tasks() As IGenericRepository(Of Infoboard.Task)
    ReadOnly Property TaskHistories() As IGenericRepository(Of TaskManagement.TaskHistoryEntry)
    ReadOnly Property TimeAccounts() As TimeAccountsRepository.ITimeAccountsRepository
    ReadOnly Property Wishes() As IGenericRepository(Of Wish)
    ReadOnly Property Wishtypes() As IGenericReadOnlyRepository(Of Wishes.WishType, Guid)
    ReadOnly Property Worktimes() As IGenericReadOnlyRepository(Of Worktime, Guid)

    Sub ClearChanges()
    Sub SaveChanges()
End Interface
End Namespace
