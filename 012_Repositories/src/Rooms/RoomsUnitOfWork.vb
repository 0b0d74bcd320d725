' Groups the room, reservation, seating-plan, task, list and shared lookup repositories behind one
' IRoomsUnitOfWork, so callers reach them all from a single object and save them together. The
' constructor builds every repository from the same context factory. Each read-only property hands
' back one of those instances, typed as its interface. Callers queue changes through the
' repositories and then call SaveChanges, which opens one fresh context, lets each participating
' repository write into it, commits once and then empties the repositories' pending changes.
' ClearChanges can also be called on its own to drop queued work without saving.
Imports Lorvator.DataModels.HumanResources
Imports HumanResources.Enums
Imports Models.Rooms
Imports Models.TaskManagement

Namespace Rooms

    Public Class RoomsUnitOfWork
        Implements IRoomsUnitOfWork

        Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IRoomsUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property

        ''' <summary>
        ''' Serves both IRoomsUnitOfWork.Categories and IFlatTaskUnitOfWork.Categories, so code that
        ''' sees this object through either interface gets the same CategoriesRepository instance
        ''' and the same pending changes.
        ''' </summary>
        Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements IRoomsUnitOfWork.Categories, IFlatTaskUnitOfWork.Categories
            Get
                Return _categories
            End Get
        End Property

        Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements IRoomsUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        ''' <summary>
        ''' Returns a nested documents unit of work rather than a single repository; its own
        ''' ClearChanges and SaveChanges are driven from the matching methods of this class.
        ''' </summary>
        Public ReadOnly Property DocumentsRepository As Models.Documents.IDocumentsUnitOfWork Implements IRoomsUnitOfWork.DocumentsRepository
            Get
                Return _documents
            End Get
        End Property

        Public ReadOnly Property Events As Models.Events.IEventsRepository Implements IRoomsUnitOfWork.Events
            Get
                Return _events
            End Get
        End Property

        Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements IRoomsUnitOfWork.Groups
            Get
                Return _groups
            End Get
        End Property

        Public ReadOnly Property History As Models.TaskManagement.ITaskHistoryEntriesRepository Implements IRoomsUnitOfWork.History
            Get
                Return _history
            End Get
        End Property

        Public ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements IRoomsUnitOfWork.Holidays
            Get
                Return _holidays
            End Get
        End Property

        ''' <summary>
        ''' Backed by a MeetingLinksRepository, which is what callers get when they ask for task
        ''' meetings; it takes part in both clearing and saving.
        ''' </summary>
        Public ReadOnly Property Meetings As Models.TaskManagement.ITaskMeetingsRepository Implements IRoomsUnitOfWork.Meetings
            Get
                Return _meetings
            End Get
        End Property

        Public ReadOnly Property NotesRepository As Models.Notes.INotesRepository Implements IRoomsUnitOfWork.NotesRepository
            Get
                Return _notes
            End Get
        End Property

        Public ReadOnly Property ReservationSeatingPlans As IReservationSeatingPlansRepository Implements IRoomsUnitOfWork.ReservationSeatingPlans
            Get
                Return _reservationSeatingPlans
            End Get
        End Property

        Public ReadOnly Property RoomConditions As Models.Rooms.IRoomConditionsRepository Implements IRoomsUnitOfWork.RoomConditions
            Get
                Return _roomConditions
            End Get
        End Property

        Public ReadOnly Property RoomReservations As Models.Rooms.IRoomReservationsRepository Implements IRoomsUnitOfWork.RoomReservations
            Get
                Return _reservations
            End Get
        End Property

        Public ReadOnly Property Rooms As Models.Rooms.IRoomsRepository Implements IRoomsUnitOfWork.Rooms
            Get
                Return _rooms
            End Get
        End Property

        Public ReadOnly Property SeatingPlans As Models.Rooms.ISeatingPlansRepository Implements IRoomsUnitOfWork.SeatingPlans
            Get
                Return _seatingPlans
            End Get
        End Property

        Public ReadOnly Property States As Models.Common.IStatesRepository Implements IRoomsUnitOfWork.States
            Get
                Return _states
            End Get
        End Property

        ''' <summary>
        ''' Like DocumentsRepository, this returns a nested unit of work whose ClearChanges and
        ''' SaveChanges are driven from this class.
        ''' </summary>
        Public ReadOnly Property SimpleList As Models.SimpleList.ISimpleListUnitOfWork Implements IRoomsUnitOfWork.SimpleList
            Get
                Return _simpleLists
            End Get
        End Property

        Public ReadOnly Property TaskRepository As Models.TaskManagement.ITasksRepository Implements IRoomsUnitOfWork.TaskRepository
            Get
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property Types As Models.Common.ITypesRepository Implements IRoomsUnitOfWork.Types
            Get
                Return _types
            End Get
        End Property

        Public ReadOnly Property Lists As Models.TreeLists.ITreeListRepository Implements IRoomsUnitOfWork.Lists
            Get
                Return _treeLists
            End Get
        End Property

        Public ReadOnly Property Items As Models.TreeLists.ITreeListItemRepository Implements IRoomsUnitOfWork.Items
            Get
                Return _treeItems
            End Get
        End Property

        ''' <summary>
        ''' Has no Public modifier and implements only ITreeListUnitOfWork.Employments; the
        ''' employments repository behind it is not part of ClearChanges or SaveChanges here.
        ''' </summary>
        ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository Implements Models.TreeLists.ITreeListUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property

        Public ReadOnly Property VersionInfo As Models.TaskManagement.IVersionInfoRepository Implements IRoomsUnitOfWork.VersionInfo
            Get
                Return _versionInfo
            End Get
        End Property

        Public ReadOnly Property Remindings As Models.Remindings.IRemindingsRepository Implements IRoomsUnitOfWork.Remindings
            Get
                Return _remindings
            End Get
        End Property

        Public ReadOnly Property ListMeetings As Models.MeetingManagement.IMeetingListRepository Implements IRoomsUnitOfWork.ListMeetings
            Get
                Return _listMeetings
            End Get
        End Property

        Public ReadOnly Property ReservedRooms As IReservedRoomsRepository Implements IRoomsUnitOfWork.ReservedRooms
            Get
                Return _reservedRooms
            End Get
        End Property

        Public ReadOnly Property Actions As Models.TaskManagement.ITaskActionsRepository Implements IRoomsUnitOfWork.Actions
            Get
                Return _actions
            End Get
        End Property

        ''' <summary>
        ''' Each field is assigned once in the constructor and not reassigned in this class, so the
        ''' properties above return the same instance for the life of this object, and changes
        ''' queued on it stay there until cleared or saved.
        ''' </summary>
        Private _businesses As Assignments.BusinessesRepository
        Private _categories As Common.CategoriesRepository
        Private _departments As Assignments.DepartmentsRepository
        Private _documents As Documents.DocumentsUnitOfWork
        Private _events As Events.EventsRepository
        Private _groups As Common.GroupsRepository
        Private _history As TaskManagement.HistoryEntriesRepository
        Private _holidays As Common.HolidaysRepository
        Private _meetings As TaskManagement.MeetingLinksRepository
        Private _notes As Common.NotesRepository
        Private _reservationSeatingPlans As ReservationSeatingPlansRepository
        Private _roomConditions As RoomConditionsRepository
        Private _reservations As RoomReservationsRepository
        Private _rooms As RoomsRepository
        Private _seatingPlans As SeatingPlansRepository
        Private _states As Common.StatesRepository
        Private _simpleLists As SimpleList.SimpleListUnitOfWork
        Private _tasks As TaskManagement.TasksRepository
        Private _types As Common.TypesRepository
        Private _treeLists As TreeLists.TreeListRepository
        Private _treeItems As TreeLists.TreeListItemRepository
        Private _employments As Feeds.EmploymentsRepository
        Private _versionInfo As TaskManagement.VersionInfoRepository
        Private _remindings As Remindings.RemindingsRepository
        Private _listMeetings As MeetingManagement.MeetingListRepository
        Private _reservedRooms As ReservedRoomsRepository
        Private _actions As TaskManagement.TaskActionsRepository

#Region "  ---  Construction and Destruction  --- "

        ''' <summary>
        ''' Kept so that SaveChanges can create a new Entities context for every save; the
        ''' repositories receive the factory itself, not a context.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Rejects a missing factory with ArgumentNullException before any repository is created,
        ''' so no repository is built without one. Every repository then receives this same factory.
        ''' </summary>
        Public Sub New(ByVal contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory

            ' --- Common repositories

            _businesses = New Assignments.BusinessesRepository(contextFactory)
            _categories = New Common.CategoriesRepository(contextFactory)
            _departments = New Assignments.DepartmentsRepository(contextFactory)
            _documents = New Documents.DocumentsUnitOfWork(contextFactory)
            _events = New Events.EventsRepository(contextFactory)
            _groups = New Common.GroupsRepository(contextFactory)
            _history = New TaskManagement.HistoryEntriesRepository(contextFactory)
            _holidays = New Common.HolidaysRepository(contextFactory)
            _meetings = New TaskManagement.MeetingLinksRepository(contextFactory)
            _notes = New Common.NotesRepository(contextFactory)
            _reservations = New RoomReservationsRepository(contextFactory)
            _reservationSeatingPlans = New ReservationSeatingPlansRepository(contextFactory)
            _roomConditions = New RoomConditionsRepository(contextFactory)
            _rooms = New RoomsRepository(contextFactory)
            _seatingPlans = New SeatingPlansRepository(contextFactory)
            _simpleLists = New SimpleList.SimpleListUnitOfWork(contextFactory)
            _states = New Common.StatesRepository(contextFactory)
            _tasks = New TaskManagement.TasksRepository(contextFactory)
            _types = New Common.TypesRepository(contextFactory)
            _treeItems = New TreeLists.TreeListItemRepository(contextFactory)
            _treeLists = New TreeLists.TreeListRepository(contextFactory)
            _employments = New Feeds.EmploymentsRepository(contextFactory)
            _versionInfo = New TaskManagement.VersionInfoRepository(contextFactory)
            _remindings = New Remindings.RemindingsRepository(contextFactory)
            _listMeetings = New MeetingManagement.MeetingListRepository(contextFactory)
            _reservedRooms = New ReservedRoomsRepository(contextFactory)
            _actions = New TaskManagement.TaskActionsRepository(contextFactory)

        End Sub

#End Region

        ''' <summary>
        ''' Drops pending changes in 21 of the held objects. Businesses, departments, holidays,
        ''' employments, list meetings and reserved rooms are not called here, so anything those
        ''' hold is left untouched. SaveChanges calls this only after a successful commit.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.Rooms.IRoomsUnitOfWork.ClearChanges
            _categories.ClearChanges()
            _documents.ClearChanges()
            _events.ClearChanges()
            _groups.ClearChanges()
            _history.ClearChanges()
            _meetings.ClearChanges()
            _notes.ClearChanges()
            _reservations.ClearChanges()
            _reservationSeatingPlans.ClearChanges()
            _roomConditions.ClearChanges()
            _rooms.ClearChanges()
            _seatingPlans.ClearChanges()
            _simpleLists.ClearChanges()
            _states.ClearChanges()
            _tasks.ClearChanges()
            _types.ClearChanges()
            _treeLists.ClearChanges()
            _treeItems.ClearChanges()
            _versionInfo.ClearChanges()
            _remindings.ClearChanges()
            _actions.ClearChanges()
        End Sub

        ''' <summary>
        ''' Saves through one short-lived context: open the connection, let the repositories add
        ''' their work, commit, then clear. If any repository or the commit throws, the exception
        ''' leaves the Using block before ClearChanges runs, so queued changes remain in the
        ''' repositories while the context is still disposed.
        ''' </summary>
        Public Sub SaveChanges() Implements Models.Rooms.IRoomsUnitOfWork.SaveChanges
            Using _context As Entities = _contextFactory.Invoke()
                ' Opening the connection by hand keeps it open for the whole block, so all
                ' repository writes and the final commit run on one connection instead of Entity
                ' Framework opening and closing it for each operation.
                _context.Database.Connection.Open()
                SaveChanges(_context)

                ' A single commit for everything the repositories added. Entity Framework writes
                ' all of it in one transaction here, so a failure leaves none of it stored.
                _context.SaveChanges()
                ' Runs only after the commit succeeded, so the repositories do not hand the same
                ' changes to the next SaveChanges call.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Public overload for a caller that owns the context. It only lets each repository put its
        ''' pending work into the given context, in the fixed order below, and neither commits nor
        ''' clears. The caller must call context.SaveChanges and then ClearChanges itself, or the
        ''' same changes are queued again on the next save. It covers the same 21 objects as
        ''' ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            _categories.SaveChanges(context)
            _documents.SaveChanges(context)
            _events.SaveChanges(context)
            _groups.SaveChanges(context)
            _history.SaveChanges(context)
            _meetings.SaveChanges(context)
            _notes.SaveChanges(context)
            _reservations.SaveChanges(context)
            _reservationSeatingPlans.SaveChanges(context)
            _roomConditions.SaveChanges(context)
            _rooms.SaveChanges(context)
            _seatingPlans.SaveChanges(context)
            _simpleLists.SaveChanges(context)
            _states.SaveChanges(context)
            _tasks.SaveChanges(context)
            _types.SaveChanges(context)
            _treeLists.SaveChanges(context)
            _treeItems.SaveChanges(context)
            _versionInfo.SaveChanges(context)
            _remindings.SaveChanges(context)
            _actions.SaveChanges(context)
        End Sub

    End Class

End Namespace
