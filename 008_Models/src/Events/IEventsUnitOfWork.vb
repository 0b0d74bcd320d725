' Declares the unit of work for events. One object hands out the events repository together with
' the many repositories an event touches, such as absences, wishes, shifts, rooms, notes, tasks
' and time accounts. It also inherits IRepository and the documents, tree-list, bookings and
' plan-state units of work, so an implementation has to satisfy all of those contracts at once.
' Most property types are written with their full namespace.
Imports Models.Cashbook
Imports Models.Documents
Imports Models.Employees
Imports Models.Wishes
Imports Models.Rooms
Imports Models.Plans
Imports Models.TimeAccountsRepository
Imports Models.TreeLists

Namespace Events

    Public Interface IEventsUnitOfWork
        Inherits IRepository
        Inherits IDocumentsUnitOfWork
        Inherits ITreeListUnitOfWork
        Inherits IBookingsUnitOfWork
        Inherits ISetPlanStatesUnitOfWork

        ReadOnly Property Absences() As Models.Employees.IAbsencesRepository
        ReadOnly Property Availabilities() As Models.Wishes.IAvailabilitiesRepository
        ReadOnly Property Businesses() As Models.Assignment.IBusinessesRepository
        ReadOnly Property CustomerContactWays() As Models.CustomerManagement.IContactWaysRepository
        ReadOnly Property Customers() As Models.CustomerManagement.ICustomersRepository
        ReadOnly Property Departments() As Models.Assignment.IDepartmentsRepository
        ReadOnly Property Editors() As IEditorsRepository
        ''' <summary>
        ''' Typed as Models.Employees.IEmploymentsRepository. This is not the Feeds interface of the
        ''' same short name, which only declares lookup functions.
        ''' </summary>
        ReadOnly Property EmployeeEmployments() As Models.Employees.IEmploymentsRepository
        ReadOnly Property EmploymentUsabilities() As Models.Employees.IEmploymentUsabilitiesRepository
        ReadOnly Property Events() As IEventsRepository
        ReadOnly Property Functions() As IFunctionsRepository
        ReadOnly Property JobActions() As Models.TaskManagement.IJobActionsRepository
        ReadOnly Property Groups() As Models.Common.IGroupsRepository
        ReadOnly Property LocationAssignments() As ILocationAssignmentsRepository
        ReadOnly Property MapMarkers() As IEventMapMarkersRepository
        ReadOnly Property Members() As IMembersRepository
        ReadOnly Property Notes() As Models.Notes.INotesRepository
        ReadOnly Property Plans() As Models.Plans.IPlansRepository
        ReadOnly Property PlanValidationRules() As Models.Plans.IPlanValidationRulesRepository
        ReadOnly Property RequiredHours() As Models.Employees.IRequiredTimesRepository
        ReadOnly Property ReservationSeatingPlans() As Models.Rooms.IReservationSeatingPlansRepository
        ReadOnly Property RoomReservations() As Models.Rooms.IRoomReservationsRepository
        ReadOnly Property SeatingPlans() As Models.Rooms.ISeatingPlansRepository
        ReadOnly Property Shifts() As Models.Plans.IShiftsRepository
        ReadOnly Property States() As Models.Common.IStatesRepository
        ''' <summary>
        ''' This is the plain TaskManagement tasks repository. IMeetingsUnitOfWork uses the same
        ''' property name Tasks for MeetingTask assignments instead.
        ''' </summary>
        ReadOnly Property Tasks() As Models.TaskManagement.ITasksRepository
        ReadOnly Property TimeAccounts() As Models.TimeAccountsRepository.ITimeAccountsRepository
        ''' <summary>
        ''' The same IAgendaRepository type that IAgendaUnitOfWork exposes under the name Tops.
        ''' </summary>
        ReadOnly Property Tops() As IAgendaRepository
        ReadOnly Property Views() As Models.Common.IViewsRepository
        ReadOnly Property Wishtypes() As Models.Wishes.IWishtypesRepository
        ReadOnly Property Worktimes() As Models.Worktimes.IWorktimesRepository
        ReadOnly Property Visibilities() As Models.Common.IVisibilitiesRepository
        ReadOnly Property Wishes() As Models.Wishes.IWishesRepository
        ReadOnly Property WorktimesStamping() As Models.WorktimesStamping.IWorktimesStampingRepository


        ''' <summary>
        ''' Returns a whole nested task unit of work rather than a repository. IMeetingsUnitOfWork
        ''' inherits IFlatTaskUnitOfWork instead of nesting it.
        ''' </summary>
        ReadOnly Property EditTaskUnitOfWork() As Models.TaskManagement.IFlatTaskUnitOfWork

    End Interface
End Namespace
