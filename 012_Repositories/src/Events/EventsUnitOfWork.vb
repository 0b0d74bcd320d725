' Gathers the event-related repositories behind one object and writes the ones that record changes
' in a single save. The constructor gives every repository but one the same context factory and
' keeps that factory for itself. SaveChanges creates one context, passes it in a fixed order to
' each saving repository and to the nested task unit of work, commits the context once, and then
' resets pending state through ClearChanges. Properties only return the instances built in the
' constructor. A caller reaching a repository through IEventsUnitOfWork or any other interface it
' implements gets the same object and the same pending changes.
Imports System.Data.Entity
Imports Models.Common
Imports Models.Repositories
Imports Models.Employees
Imports Models.Events
Imports Models.Plans
Imports Models.Documents
Imports Models.Cashbook
Imports System.Data.Entity.Infrastructure
Imports System.Threading
Imports HumanResourcesEntities = Lorvator.DataModels.HumanResources.Entities

Namespace Events

  ''' <summary> A single context event unit of work with multiple repositories. </summary>
  Public Class EventsUnitOfWork
    Implements IEventsUnitOfWork

    ''' <summary>
    ''' Fields typed by an interface, like this one, are only handed out through properties.
    ''' ClearChanges and SaveChanges never call them, so nothing staged through them is written or
    ''' reset by this class.
    ''' </summary>
    Private ReadOnly _absences As IAbsencesRepository
    ''' <summary>
    ''' Fields typed by a concrete class, like this one, are exactly the 29 that ClearChanges and
    ''' SaveChanges call, in matching order. When a repository is added to or removed from one of
    ''' those methods, change the other method to match so that what is saved is also what gets
    ''' cleared.
    ''' </summary>
    Private ReadOnly _attachments As Documents.AttachmentsRepository
    Private ReadOnly _availabilities As Wishes.AvailabilitiesRepository
    Private ReadOnly _bookings As Cashbook.BookingsRepository
    Private ReadOnly _bookingAccounts As Cashbook.BookingAccountsRepository
    Private ReadOnly _businesses As Models.Assignment.IBusinessesRepository
    Private ReadOnly _categories As ICategoriesRepository
    Private ReadOnly _customerContactWays As CustomerManagement.CustomerContactWaysRepository
    Private ReadOnly _customers As Models.CustomerManagement.ICustomersRepository
    Private ReadOnly _departments As Models.Assignment.IDepartmentsRepository
    Private ReadOnly _editors As EditorsRepository
    ''' <summary> The context that spans all repositories. </summary>
    Private ReadOnly _contextFactory As Func(Of HumanResourcesEntities)
    ''' <summary>
    ''' Nested task unit of work built from the same factory. SaveChanges hands it the shared
    ''' context through its context overload, so its task changes are committed by the same database
    ''' SaveChanges as everything else here, and ClearChanges resets it as well.
    ''' </summary>
    Private ReadOnly _editTask As TaskManagement.TaskUnitOfWork
    ''' <summary>
    ''' Three employments repositories from different model namespaces are held side by side: this
    ''' one is exposed as EmployeeEmployments, _employments as DocumentsEmployments and
    ''' _feedEmployments as Employments. None of them takes part in saving or clearing.
    ''' </summary>
    Private ReadOnly _employeeEmployments As Models.Employees.IEmploymentsRepository
    Private ReadOnly _employments As Models.EmployeePortal.IEmploymentsRepository
    Private ReadOnly _events As EventsRepository
    Private ReadOnly _feedEmployments As Models.Feeds.IEmploymentsRepository
    ''' <inheritdoc />
    Public ReadOnly Property EmployeeEmployments As Models.Employees.IEmploymentsRepository Implements IEventsUnitOfWork.EmployeeEmployments
      Get
        Return _employeeEmployments
      End Get
    End Property
    Private ReadOnly _jobActions As TaskManagement.JobActionsRepository
    Private ReadOnly _locationAssignments As LocationAssignmentsRepository
    Private ReadOnly _mapMarkers As MapMarkersRepository
    Private ReadOnly _members As MembersRepository
    Private ReadOnly _moneyAccounts As Cashbook.MoneyAccountsRepository
    Private ReadOnly _notes As Common.NotesRepository
    Private ReadOnly _plans As Plans.PlansRepository
    Private ReadOnly _functions As FunctionsRepository
    Private ReadOnly _requiredHours As IRequiredTimesRepository
    Private ReadOnly _reservationSeatingPlans As Rooms.ReservationSeatingPlansRepository
    Private ReadOnly _roomReservations As Rooms.RoomReservationsRepository
    Private ReadOnly _seatingPlans As Rooms.SeatingPlansRepository
    Private ReadOnly _shifts As Models.Plans.IShiftsRepository
    Private ReadOnly _states As IStatesRepository
    ''' <summary>
    ''' A separate instance from the TasksRepository held inside _editTask, and each keeps its own
    ''' pending changes. Both are saved into the same context: the nested one first, through
    ''' _editTask, then this one.
    ''' </summary>
    Private ReadOnly _tasks As TaskManagement.TasksRepository
    Private ReadOnly _timeAccounts As Models.TimeAccountsRepository.ITimeAccountsRepository
    Private ReadOnly _treeLists As TreeLists.TreeListRepository
    Private ReadOnly _treeItems As TreeLists.TreeListItemRepository
    Private ReadOnly _tops As AgendaRepository
    Private ReadOnly _types As Models.Common.ITypesRepository
    Private ReadOnly _usabilities As Models.Employees.IEmploymentUsabilitiesRepository
    Private ReadOnly _validationRules As Models.Plans.IPlanValidationRulesRepository
    Private ReadOnly _views As Common.ViewsRepository
    Private ReadOnly _wishes As Wishes.WishesRepository
    Private ReadOnly _wishtypes As Models.Wishes.IWishtypesRepository
    Private ReadOnly _worktimes As Worktimes.WorktimesRepository
    Private ReadOnly _visibilities As Common.VisibilitiesRepository
    Private ReadOnly _quickMessages As Messages.QuickMessagesRepository
    Private ReadOnly _worktimesStamping As WorktimesStamping.WorktimesStampingRepository

    ''' <inheritdoc />
    Public ReadOnly Property Absences As IAbsencesRepository Implements IEventsUnitOfWork.Absences
      Get
        Return _absences
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Attachments As Models.Documents.IAttachmentsRepository Implements IEventsUnitOfWork.Attachments
      Get
        Return _attachments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Availabilities As Models.Wishes.IAvailabilitiesRepository Implements IEventsUnitOfWork.Availabilities
      Get
        Return _availabilities
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property BookingAccounts As Models.Cashbook.IBookingAccountsRepository Implements IEventsUnitOfWork.BookingAccounts
      Get
        Return _bookingAccounts
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Bookings As Models.Cashbook.IBookingsRepository Implements IEventsUnitOfWork.Bookings
      Get
        Return _bookings
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IEventsUnitOfWork.Businesses
      Get
        Return _businesses
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Categories As ICategoriesRepository Implements IEventsUnitOfWork.Categories, IDocumentsUnitOfWork.Categorys
      Get
        ' The same instance also answers IDocumentsUnitOfWork.Categorys, so callers using either
        ' interface work with one repository object.
        Return _categories
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property CustomerContactWays As Models.CustomerManagement.IContactWaysRepository Implements IEventsUnitOfWork.CustomerContactWays
      Get
        Return _customerContactWays
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Customers As Models.CustomerManagement.ICustomersRepository Implements IEventsUnitOfWork.Customers
      Get
        Return _customers
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements IEventsUnitOfWork.Departments
      Get
        Return _departments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Editors As IEditorsRepository Implements IEventsUnitOfWork.Editors
      Get
        Return _editors
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property EmploymentUsabilities As IEmploymentUsabilitiesRepository Implements IEventsUnitOfWork.EmploymentUsabilities
      Get
        Return _usabilities
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property DocumentsEmployments As Models.EmployeePortal.IEmploymentsRepository Implements IEventsUnitOfWork.DocumentsEmployments
      Get
        Return _employments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Events As IEventsRepository Implements IEventsUnitOfWork.Events, ISetPlanStatesUnitOfWork.Events
      Get
        ' Also implements ISetPlanStatesUnitOfWork.Events. Together with Plans, this lets the
        ' class be passed where that interface is expected, and both members are backed by
        ' repositories that SaveChanges writes.
        Return _events
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Functions As IFunctionsRepository Implements IEventsUnitOfWork.Functions
      Get
        Return _functions
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property LorvatorAccounts As Models.Cashbook.ILorvatorAccountsRepository Implements IEventsUnitOfWork.LorvatorAccounts
      Get
        Return _lorvatorAccounts
      End Get
    End Property
    ''' <summary>
    ''' Declared beside its property rather than with the other fields. Like the other
    ''' interface-typed fields, it is neither saved nor cleared here.
    ''' </summary>
    Private ReadOnly _lorvatorAccounts As Models.Cashbook.ILorvatorAccountsRepository

    ''' <inheritdoc />
    Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements IEventsUnitOfWork.Groups, IDocumentsUnitOfWork.Groups, IBookingsUnitOfWork.Groups
      Get
        ' One GroupsRepository instance backs the Groups member of IEventsUnitOfWork,
        ' IDocumentsUnitOfWork and IBookingsUnitOfWork alike.
        Return _groups
      End Get
    End Property
    Private ReadOnly _groups As Models.Common.IGroupsRepository

    ''' <inheritdoc />
    Public ReadOnly Property JobActions As Models.TaskManagement.IJobActionsRepository Implements IEventsUnitOfWork.JobActions
      Get
        Return _jobActions
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property LocationAssignments As ILocationAssignmentsRepository Implements IEventsUnitOfWork.LocationAssignments
      Get
        Return _locationAssignments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property MapMarkers As IEventMapMarkersRepository Implements IEventsUnitOfWork.MapMarkers
      Get
        Return _mapMarkers
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Members As IMembersRepository Implements IEventsUnitOfWork.Members
      Get
        Return _members
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property MoneyAccounts As Models.Cashbook.IMoneyAccountsRepository Implements IEventsUnitOfWork.MoneyAccounts
      Get
        Return _moneyAccounts
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements IEventsUnitOfWork.Notes
      Get
        Return _notes
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Plans As Models.Plans.IPlansRepository Implements IEventsUnitOfWork.Plans, ISetPlanStatesUnitOfWork.Plans
      Get
        ' The same PlansRepository answers ISetPlanStatesUnitOfWork.Plans. Plan changes made
        ' through either interface are staged in SaveChanges and reset in ClearChanges.
        Return _plans
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property PlanValidationRules As Models.Plans.IPlanValidationRulesRepository Implements IEventsUnitOfWork.PlanValidationRules
      Get
        Return _validationRules
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property RequiredHours As IRequiredTimesRepository Implements IEventsUnitOfWork.RequiredHours
      Get
        Return _requiredHours
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property ReservationSeatingPlans As Models.Rooms.IReservationSeatingPlansRepository Implements IEventsUnitOfWork.ReservationSeatingPlans
      Get
        Return _reservationSeatingPlans
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property RoomReservations As Models.Rooms.IRoomReservationsRepository Implements IEventsUnitOfWork.RoomReservations
      Get
        Return _roomReservations
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Shifts As Models.Plans.IShiftsRepository Implements IEventsUnitOfWork.Shifts
      Get
        Return _shifts
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property States As IStatesRepository Implements IEventsUnitOfWork.States
      Get
        Return _states
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Tasks As Models.TaskManagement.ITasksRepository Implements IEventsUnitOfWork.Tasks
      Get
        Return _tasks
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Tops As IAgendaRepository Implements IEventsUnitOfWork.Tops
      Get
        Return _tops
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Views As IViewsRepository Implements IEventsUnitOfWork.Views
      Get
        Return _views
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property EditTaskUnitOfWork As Models.TaskManagement.IFlatTaskUnitOfWork Implements IEventsUnitOfWork.EditTaskUnitOfWork
      Get
        ' Returned as IFlatTaskUnitOfWork. Changes made through it are staged and committed when
        ' this class's SaveChanges runs, and reset by this class's ClearChanges.
        Return _editTask
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Wishtypes As Models.Wishes.IWishtypesRepository Implements IEventsUnitOfWork.Wishtypes
      Get
        Return _wishtypes
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Lists As Models.TreeLists.ITreeListRepository Implements IEventsUnitOfWork.Lists
      Get
        Return _treeLists
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Items As Models.TreeLists.ITreeListItemRepository Implements IEventsUnitOfWork.Items
      Get
        Return _treeItems
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository Implements IEventsUnitOfWork.Employments
      Get
        Return _feedEmployments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TimeAccounts As Models.TimeAccountsRepository.ITimeAccountsRepository Implements IEventsUnitOfWork.TimeAccounts
      Get
        Return _timeAccounts
      End Get
    End Property

    Public ReadOnly Property Types As Models.Common.ITypesRepository Implements IEventsUnitOfWork.Types
      Get
        Return _types
      End Get
    End Property

    Public ReadOnly Property Worktimes As Models.Worktimes.IWorktimesRepository Implements IEventsUnitOfWork.Worktimes
      Get
        Return _worktimes
      End Get
    End Property

    Public ReadOnly Property Visibilities As IVisibilitiesRepository Implements IEventsUnitOfWork.Visibilities
      Get
        Return _visibilities
      End Get
    End Property

    Public ReadOnly Property SeatingPlans As Models.Rooms.ISeatingPlansRepository Implements IEventsUnitOfWork.SeatingPlans
      Get
        Return _seatingPlans
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property QuickMessages As Models.Messages.IQuickMessagesRepository Implements IEventsUnitOfWork.QuickMessages
      Get
        Return _quickMessages
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Wishes As Models.Wishes.IWishesRepository Implements IEventsUnitOfWork.Wishes
      Get
        Return _wishes
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property WorktimesStamping As Models.WorktimesStamping.IWorktimesStampingRepository Implements IEventsUnitOfWork.WorktimesStamping
      Get
        Return _worktimesStamping
      End Get
    End Property

    ''' <summary>
    ''' Builds every repository and nested unit once and keeps them for the object's lifetime. All
    ''' the fields are ReadOnly, so the instances that callers receive never change after
    ''' construction.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of HumanResourcesEntities))
      ' Checked before anything is stored, so a missing factory fails at construction instead of
      ' later, when SaveChanges invokes it.
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      ' Kept so that SaveChanges can create the single context used for one save.
      _contextFactory = contextFactory
      ' Each repository receives the factory delegate itself, not a context object. The context
      ' that the saving repositories write through is created later, inside SaveChanges.
      _absences = New Employees.AbsencesRepository(contextFactory)
      _attachments = New Documents.AttachmentsRepository(contextFactory)
      _bookingAccounts = New Cashbook.BookingAccountsRepository(contextFactory)
      _bookings = New Cashbook.BookingsRepository(contextFactory)
      _businesses = New Assignments.BusinessesRepository(contextFactory)
      _categories = New Common.CategoriesRepository(contextFactory)
      _customerContactWays = New CustomerManagement.CustomerContactWaysRepository(contextFactory)
      _customers = New CustomerManagement.CustomersRepository(contextFactory)
      _departments = New Assignments.DepartmentsRepository(contextFactory)
      _editors = New EditorsRepository(contextFactory)
      _editTask = New TaskManagement.TaskUnitOfWork(contextFactory)
      _employeeEmployments = New Employees.EmploymentsRepository(contextFactory)
      _employments = New EmployeePortal.EmploymentsRepository(contextFactory)
      _events = New EventsRepository(contextFactory)
      _feedEmployments = New Feeds.EmploymentsRepository(contextFactory)
      _functions = New FunctionsRepository(contextFactory)
      _lorvatorAccounts = New Cashbook.LorvatorAccountsRepository(contextFactory)
      _groups = New Common.GroupsRepository(contextFactory)
      _jobActions = New TaskManagement.JobActionsRepository(contextFactory)
      _locationAssignments = New LocationAssignmentsRepository(contextFactory)
      _mapMarkers = New MapMarkersRepository(contextFactory)
      _members = New MembersRepository(contextFactory)
      _moneyAccounts = New Cashbook.MoneyAccountsRepository(contextFactory)
      _notes = New Common.NotesRepository(contextFactory)
      _plans = New Plans.PlansRepository(contextFactory)
      _quickMessages = New Messages.QuickMessagesRepository(contextFactory)
      _requiredHours = New Employees.RequiredTimesRepository(contextFactory)
      _reservationSeatingPlans = New Rooms.ReservationSeatingPlansRepository(contextFactory)
      _roomReservations = New Rooms.RoomReservationsRepository(contextFactory)
      _seatingPlans = New Rooms.SeatingPlansRepository(contextFactory)
      _shifts = New Plans.ShiftsRepository(contextFactory)
      _states = New Common.StatesRepository(contextFactory)
      _tasks = New TaskManagement.TasksRepository(contextFactory)
      _timeAccounts = New TimeAccounts.TimeAccountsRepository(contextFactory)
      _treeItems = New TreeLists.TreeListItemRepository(contextFactory)
      _treeLists = New TreeLists.TreeListRepository(contextFactory)
      _tops = New AgendaRepository(contextFactory)
      _types = New Common.TypesRepository(contextFactory)
      _usabilities = New Employees.EmploymentUsabilitiesRepository(contextFactory)
      ' The only repository built without the context factory. It is also not among those saved or
      ' cleared.
      _validationRules = New Plans.ValidationRulesRepository()
      _views = New Common.ViewsRepository(contextFactory)
      _availabilities = New Wishes.AvailabilitiesRepository(contextFactory)
      _wishes = New Wishes.WishesRepository(contextFactory)
      _wishtypes = New Wishes.WishtypesRepository(contextFactory)
      _worktimes = New Worktimes.WorktimesRepository(contextFactory)
      _visibilities = New Common.VisibilitiesRepository(contextFactory)
      _worktimesStamping = New WorktimesStamping.WorktimesStampingRepository(contextFactory)
    End Sub

    ''' <inheritdoc />
    Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
      ' Resets the same 29 repositories that SaveChanges writes, in the same order. SaveChanges
      ' calls it as its last step, and because it is public it can also be called on its own
      ' outside a save.
      _attachments.ClearChanges()
      _bookingAccounts.ClearChanges()
      _bookings.ClearChanges()
      _customerContactWays.ClearChanges()
      _editors.ClearChanges()
      ' Forwards to the nested unit, which clears its own 20 members in turn, including its
      ' documents and simple-list units.
      _editTask.ClearChanges()
      _events.ClearChanges()
      _functions.ClearChanges()
      _jobActions.ClearChanges()
      _locationAssignments.ClearChanges()
      _mapMarkers.ClearChanges()
      _members.ClearChanges()
      _moneyAccounts.ClearChanges()
      _notes.ClearChanges()
      _plans.ClearChanges()
      _quickMessages.ClearChanges()
      _reservationSeatingPlans.ClearChanges()
      _roomReservations.ClearChanges()
      _seatingPlans.ClearChanges()
      _tasks.ClearChanges()
      _treeItems.ClearChanges()
      _treeLists.ClearChanges()
      _tops.ClearChanges()
      _views.ClearChanges()
      _availabilities.ClearChanges()
      _wishes.ClearChanges()
      _worktimes.ClearChanges()
      _visibilities.ClearChanges()
      _worktimesStamping.ClearChanges()
    End Sub

    ''' <inheritdoc />
    Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
      ' A fresh context is created for each save. Using disposes it when the block ends, whether
      ' the steps succeed or throw, so it never outlives this call.
      Using databaseContext As HumanResourcesEntities = _contextFactory.Invoke
        ' Opening the connection by hand keeps it open across every repository call and the final
        ' commit, because Entity Framework does not close a connection it did not open. Disposing
        ' the context at the end of the Using block releases it.
        databaseContext.Database.Connection.Open()
        ' Each repository hands its pending changes to the shared context. The order of these
        ' calls decides the order in which the changes reach the context.
        _attachments.SaveChanges(databaseContext)
        _bookingAccounts.SaveChanges(databaseContext)
        _bookings.SaveChanges(databaseContext)
        _customerContactWays.SaveChanges(databaseContext)
        _editors.SaveChanges(databaseContext)
        ' The context overload of the nested unit only stages into this same context; it neither
        ' commits nor clears. The commit and ClearChanges at the end of this method cover its
        ' changes too.
        _editTask.SaveChanges(databaseContext)
        _events.SaveChanges(databaseContext)
        _functions.SaveChanges(databaseContext)
        _jobActions.SaveChanges(databaseContext)
        _locationAssignments.SaveChanges(databaseContext)
        _mapMarkers.SaveChanges(databaseContext)
        _members.SaveChanges(databaseContext)
        _moneyAccounts.SaveChanges(databaseContext)
        _notes.SaveChanges(databaseContext)
        _plans.SaveChanges(databaseContext)
        _quickMessages.SaveChanges(databaseContext)
        _reservationSeatingPlans.SaveChanges(databaseContext)
        _roomReservations.SaveChanges(databaseContext)
        _seatingPlans.SaveChanges(databaseContext)
        _tasks.SaveChanges(databaseContext)
        _treeItems.SaveChanges(databaseContext)
        _treeLists.SaveChanges(databaseContext)
        _tops.SaveChanges(databaseContext)
        _views.SaveChanges(databaseContext)
        _availabilities.SaveChanges(databaseContext)
        _wishes.SaveChanges(databaseContext)
        _worktimes.SaveChanges(databaseContext)
        _visibilities.SaveChanges(databaseContext)
        _worktimesStamping.SaveChanges(databaseContext)
        ' One commit for everything the repositories left tracked in the context. Entity Framework
        ' runs a single SaveChanges call in one transaction by default, so the changes written by
        ' this call either all succeed or all fail.
        databaseContext.SaveChanges()
        ' Reached only after the commit succeeds. If any step above throws, ClearChanges never
        ' runs and every repository keeps its pending state.
        ClearChanges()
      End Using
    End Sub

  End Class

End Namespace
