' Gathers thirteen employee-portal repositories behind one unit of work, all built from the same
' factory that creates HumanResources entity contexts. Seven of them take part in saving:
' SaveChanges opens one fresh context, has each of those seven apply its pending changes to it in
' a fixed order, commits once, and then clears their pending changes. EmployeePrivilegesRepository
' is a query-only source that builds privilege rows by joining role assignments, roles and role
' rights, using a short-lived context for each query.
Imports Lorvator
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal

  Public Class EmployeePortalUnitOfWork
    Implements IEmployeePortalUnitOfWork

    Private _absences As AbsencesRepository
    Private _employeePrivileges As EmployeePrivilegesRepository
    Private _employments As EmploymentsRepository
    Private _holidays As Repositories.Common.HolidaysRepository
    Private _plans As PlansRepository
    Private _messages As MessagesRepository
    Private _messageReceivers As MessageReceiversRepository
    Private _taskHistories As Repositories.TaskManagement.HistoryEntriesRepository
    Private _tasks As Repositories.Infoboard.TasksRepository
    Private _timeAccounts As Repositories.TimeAccounts.TimeAccountsRepository
    Private _wishes As WishesRepository
    Private _wishTypes As Repositories.Wishes.WishtypesRepository
    Private _worktimes As WorktimesRepository
    ''' <summary>
    ''' Kept so that SaveChanges can create its own context for the commit, separate from any
    ''' context a repository opens for its reads.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public ReadOnly Property Absences As IGenericRepository(Of Absence) Implements IEmployeePortalUnitOfWork.Absences
      Get
        Return _absences
      End Get
    End Property
    Public ReadOnly Property EmployeePrivileges As IGenericReadOnlyRepository(Of EmployeePrivilege) Implements IEmployeePortalUnitOfWork.EmployeePrivileges
      Get
        Return _employeePrivileges
      End Get
    End Property
    Public ReadOnly Property Employments As IEmploymentsRepository Implements IEmployeePortalUnitOfWork.Employments
      Get
        Return _employments
      End Get
    End Property
    Public ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements IEmployeePortalUnitOfWork.Holidays
      Get
        Return _holidays
      End Get
    End Property
    Public ReadOnly Property Plans As IGenericReadOnlyRepository(Of Plan, Guid) Implements IEmployeePortalUnitOfWork.Plans
      Get
        Return _plans
      End Get
    End Property
    Public ReadOnly Property Messages As IMessagesRepository Implements IEmployeePortalUnitOfWork.Messages
      Get
        Return _messages
      End Get
    End Property
    Public ReadOnly Property MessageReceivers As IMessageReceiversRepository Implements IEmployeePortalUnitOfWork.MessageReceivers
      Get
        Return _messageReceivers
      End Get
    End Property
    Public ReadOnly Property TaskHistories As IGenericRepository(Of Models.TaskManagement.TaskHistoryEntry) Implements IEmployeePortalUnitOfWork.TaskHistories
      Get
        Return _taskHistories
      End Get
    End Property
    Public ReadOnly Property Tasks As IGenericRepository(Of Models.Infoboard.Task) Implements IEmployeePortalUnitOfWork.Tasks
      Get
        Return _tasks
      End Get
    End Property
    Public ReadOnly Property TimeAccounts As Models.TimeAccountsRepository.ITimeAccountsRepository Implements IEmployeePortalUnitOfWork.TimeAccounts
      Get
        Return _timeAccounts
      End Get
    End Property
    Public ReadOnly Property Wishes As IGenericRepository(Of Wish) Implements IEmployeePortalUnitOfWork.Wishes
      Get
        Return _wishes
      End Get
    End Property
    Public ReadOnly Property Wishtypes As IGenericReadOnlyRepository(Of Models.Wishes.WishType, Guid) Implements IEmployeePortalUnitOfWork.Wishtypes
      Get
        Return _wishTypes
      End Get
    End Property
    Public ReadOnly Property Worktimes As IGenericReadOnlyRepository(Of Worktime, Guid) Implements IEmployeePortalUnitOfWork.Worktimes
      Get
        Return _worktimes
      End Get
    End Property


    ''' <summary>
    ''' Every repository gets the same factory, so they all reach one database. A null factory is
    ''' rejected before any repository is built.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))

      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

      Me._contextFactory = contextFactory
      _absences = New AbsencesRepository(contextFactory)
      _employeePrivileges = New EmployeePrivilegesRepository(contextFactory)
      _employments = New EmploymentsRepository(contextFactory)
      _holidays = New Repositories.Common.HolidaysRepository(contextFactory)
      _plans = New PlansRepository(contextFactory)
      _messages = New MessagesRepository(contextFactory)
      _messageReceivers = New MessageReceiversRepository(contextFactory)
      _taskHistories = New Repositories.TaskManagement.HistoryEntriesRepository(contextFactory)
      _tasks = New Repositories.Infoboard.TasksRepository(contextFactory)
      _timeAccounts = New Repositories.TimeAccounts.TimeAccountsRepository(contextFactory)
      _wishes = New WishesRepository(contextFactory)
      _wishTypes = New Repositories.Wishes.WishtypesRepository(contextFactory)
      _worktimes = New WorktimesRepository(contextFactory)

    End Sub
    ''' <summary>
    ''' Only the seven repositories that SaveChanges writes through are cleared. Privileges,
    ''' holidays, plans, time accounts, wish types and worktimes are not touched here.
    ''' </summary>
    Public Sub ClearChanges() Implements IEmployeePortalUnitOfWork.ClearChanges

      _absences.ClearChanges()
      _employments.ClearChanges()
      _messages.ClearChanges()
      _messageReceivers.ClearChanges()
      _taskHistories.ClearChanges()
      _tasks.ClearChanges()
      _wishes.ClearChanges()

    End Sub
    Public Sub SaveChanges() Implements IEmployeePortalUnitOfWork.SaveChanges
      ' A new context is created for each save and disposed by the Using block, so entities
      ' tracked by earlier saves do not carry over into this one.
      Using context = _contextFactory.Invoke()
        ' Opening the connection by hand keeps it open across all the repository calls and the
        ' final commit, until the context is disposed.
        context.Database.Connection.Open()

        ' Each repository is handed the same context, so their changes are committed together by
        ' the single context.SaveChanges call below.
        _absences.SaveChanges(context)
        _employments.SaveChanges(context)
        _messages.SaveChanges(context)
        _messageReceivers.SaveChanges(context)
        _taskHistories.SaveChanges(context)
        _tasks.SaveChanges(context)
        _wishes.SaveChanges(context)
        context.SaveChanges()
        ' This runs only after the commit returns. If any earlier step throws, the pending changes
        ' stay in the repositories, and the caller can retry or call ClearChanges.
        ClearChanges()
      End Using

    End Sub


  End Class

  Public Class EmployeePrivilegesRepository
    Implements IGenericReadOnlyRepository(Of EmployeePrivilege)

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))

      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

      Me._contextFactory = contextFactory

    End Sub

    ''' <summary>
    ''' The filter is composed onto the joined IQueryable. ToList runs the query while the context
    ''' is still alive, because the results could not be read after the Using block disposes it. A
    ''' null query throws before any context is created.
    ''' </summary>
    Public Function GetItems(query As IQuery(Of Models.EmployeePortal.EmployeePrivilege)) As IEnumerable(Of EmployeePrivilege) Implements IGenericReadOnlyRepository(Of EmployeePrivilege).GetItems
      If query Is Nothing Then Throw New ArgumentNullException("query")

      Using context = _contextFactory.Invoke

        Return GetPrivileges(context).Where(query.AsExpression).ToList

      End Using

    End Function

    ''' <summary>
    ''' An employment gets one row for each right of each role assigned to it. For example, roles
    ''' with 3 and 2 rights give 5 rows, and the same right reached through two roles appears twice.
    ''' IsSet is true for any non-zero Wert. FunktionsId and ProgId are cast straight to the enums,
    ''' so ids without a named member pass through unchanged.
    ''' </summary>
    Private Function GetPrivileges(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of EmployeePrivilege)

      Return From assignment In context.ADR_RollenSet
             Join role In context.FST_MitarbeiterrollenSet
                  On assignment.RolleUID Equals role.RolleUID
             Join privilege In context.FST_MitarbeiterrollenRechteSet
                  On role.RolleUID Equals privilege.RolleUID
             Select New EmployeePrivilege With
               {
                 .EmploymentUID = assignment.BeschäftigungUID,
                 .Function = CType(privilege.FunktionsId, HumanResourcesEnums.Mitarbeiterrechte),
                 .Program = CType(privilege.ProgId, HumanResourcesEnums.ProgrammIds),
                 .IsSet = privilege.Wert <> 0
               }

    End Function

  End Class

End Namespace
