Imports System.Data.Entity
Imports LiteDB
Imports Models.Solrotro
Imports Models.TaskManagement
Imports Repositories.Assignments
Imports Repositories.Feeds
Imports Repositories.ScrumBuckets
Imports Repositories.Pins
Imports Repositories.Common
Imports Repositories.CustomerManagement
Imports Repositories.Documents
Imports Repositories.MeetingManagement
Imports Repositories.Notifications
Imports Repositories.Organization
Imports Repositories.SimpleList
Imports Repositories.TaskManagement
Imports Repositories.ServiceTrips
Imports Repositories.Rooms
Imports Repositories.Solrotro.Tasks
Imports Repositories.TreeLists
Imports Repositories.Mails
Imports Repositories.Employees
Imports Repositories.Events

Namespace Solrotro
    Partial Public Class SolrotroUnitOfWork
        Implements ISolrotroUnitOfWork

#Region "Private Fields"

        ''' <summary>
        ''' Coordinates every Solrotro repository over one context factory and an optional LiteDB
        ''' factory, and saves or discards their pending changes as one unit. The factory is invoked
        ''' for each save, so no context is held between saves.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        ''' <summary>
        ''' May be Nothing. It is only invoked by SaveLocalChanges, and only after a null check.
        ''' </summary>
        Private ReadOnly _localDbFactory As Func(Of LiteDatabase)

        ''' <summary>
        ''' The repositories and units of work of the unit, as the constructor creates them.
        ''' </summary>
        Private _bucket As ScrumBucketUnitOfWork
        Private _customerProjectMember As CustomerProjectMemberRepository
        ''' <summary>
        ''' The CustomerManagement customer projects repository. The namespace is written out
        ''' because a Feeds class with the same simple name is held in _taskCustomerProjects. The
        ''' two are separate instances, and each takes part in saving and clearing only through its
        ''' own calls.
        ''' </summary>
        Private _customerProjects As Repositories.CustomerManagement.CustomerProjectsRepository
        ''' <summary>
        ''' The Feeds employments repository. Two more employments repositories of other types live
        ''' in _meetingEmployment and _documentEmployments. Each of the three is its own instance,
        ''' so changes staged through one are not held by the others.
        ''' </summary>
        Private _employments As Repositories.Feeds.EmploymentsRepository
        Private _feeds As FeedsRepository
        Private _feedStickers As FeedStickersRepository
        ''' <summary>
        ''' Backs the public SolrotroMeetings property. A MeetingManagement repository with the same
        ''' simple name is kept separately in _meetingsRepository and is handed out only through the
        ''' private Meetings property.
        ''' </summary>
        Private _meetings As Repositories.Solrotro.MeetingsRepository
        Private _myDayAppointment As Repositories.Solrotro.MyDayAppointmentRepository
        Private _notes As NotesRepository
        Private _readMarks As ReadMarksRepository
        Private _receivers As ReceiversRepository
        Private _states As StatesRepository
        Private _stickers As StickersRepository
        Private _taskContext As TaskContextsRepository
        Private _documents As DocumentsUnitOfWork
        Private _customer As Repositories.CustomerManagement.CustomersRepository
        ''' <summary>
        ''' One instance answers Typs and Types of this unit and Types of the tree-list unit of
        ''' work. Changes staged under any of those names therefore go through a single SaveChanges
        ''' call and a single ClearChanges call.
        ''' </summary>
        Private _typ As TypesRepository
        Private _pin As PinsUnitOfWork
        Private _category As CategoriesRepository
        Private _group As GroupsRepository
        Private _notification As NotificationRepository
        Private _simpleList As SimpleListUnitOfWork
        Private _customerProjectTasks As CustomerProjectTasksRepository
        Private _meetingParticipations As EmploymentMeetingsRepository
        Private _holidays As HolidaysRepository
        ''' <summary>
        ''' This pair backs MeetingAlternatives and MeetingAlternativesVotingsRepository. The fields
        ''' _alternatives and _alternativeVotings hold other instances of the same two types, so the
        ''' two pairs never share state.
        ''' </summary>
        Private _meetingAlternatives As MeetingAlternativesRepository
        Private _meetingAlternativesVotings As AlternativesVotingsRepository
        Private _settings As SettingsRepository
        Private _taskHistoryEntries As HistoryEntriesRepository
        Private _sprints As SprintsRepository
        Private _sprintParticipants As SprintParticipantRepository
        Private _taskBoardRepository As Repositories.Solrotro.Tasks.TaskBoardRepository
        Private _views As Repositories.Common.ViewsRepository
        Private _taskFolders As FoldersRepository
        Private _absenceRepository As AbsencesRepository
        Private _team As Repositories.Organization.TeamsRepository
        Private _treeLists As TreeListRepository
        Private _treeItems As TreeListItemRepository
        Private _remindings As Repositories.Remindings.RemindingsRepository
        Private _alternatives As MeetingAlternativesRepository
        Private _alternativeVotings As AlternativesVotingsRepository
        Private _attachments As AttachmentsRepository
        Private _businesses As BusinessesRepository
        Private _companies As CompaniesRepository
        Private _departments As DepartmentsRepository
        Private _meetingsRepository As Repositories.MeetingManagement.MeetingsRepository
        Private _participants As ParticipantsRepository
        Private _pollOptions As MeetingPollOptionsRepository
        Private _polls As MeetingPollsRepository
        Private _pollVotes As MeetingPollVotesRepository
        Private _protocols As ProtocolsRepository
        Private _meetingTasks As MeetingTasksRepository
        Private _tops As TopsRepository
        Private _customerAddresses As CustomerAddressesRepository
        ''' <summary>
        ''' Its type is a data-access class, not a Repository class. It is still exposed as the
        ''' customer list repository of this unit and as Customers of the task unit of work, and
        ''' both names return this one object.
        ''' </summary>
        Private _customerList As CustomerListDataAccess
        Private _reservations As MeetingReservationsRepository
        Private _meetingEmployment As Repositories.Employees.EmploymentsRepository
        Private _meetingList As Repositories.MeetingManagement.MeetingListRepository
        Private _serviceTrips As ServiceTripUnitOfWork
        Private _rooms As RoomsUnitOfWork
        Private _taskMeetings As MeetingLinksRepository
        Private _taskActions As TaskActionsRepository
        ''' <summary>
        ''' Same class name as the type of _customerProjects, but from the Feeds namespace. It is
        ''' only ever handed out as a generic read-only repository keyed by Guid.
        ''' </summary>
        Private _taskCustomerProjects As Repositories.Feeds.CustomerProjectsRepository
        Private _projectRights As ProjectRightsRepository
        Private _reminders As RemindersRepository
        Private _tags As TagsRepository
        Private _taskTemplateActions As TaskTemplateActionsRepository
        Private _taskTemplates As TaskTemplatesRepository
        Private _taskTemplateVisibilities As TaskTemplateVisibilitiesRepository
        Private _versionInfo As VersionInfoRepository
        Private _tasks As Repositories.TaskManagement.TasksRepository
        ''' <summary>
        ''' The third employments field, holding the employee portal type. It backs
        ''' DocumentsEmployments, and it is the only one of the three employments fields that
        ''' SaveChanges stages and ClearChanges clears.
        ''' </summary>
        Private _documentEmployments As Repositories.EmployeePortal.EmploymentsRepository
        Private _reservationBook As Repositories.ReservationBook.ReservationBookRepository
        ''' <summary>
        ''' A plain rooms repository, separate from the rooms unit of work in _rooms. Only the
        ''' private ReservationRooms property returns it, on behalf of the rooms and reservation
        ''' book interfaces.
        ''' </summary>
        Private _reservationRooms As Repositories.Rooms.RoomsRepository
        Private _editEmployee As EmployeeRepository
        Private _editEmployeeAddresses As EmployeeAddressRepository
        Private _editEmployeeContacts As EmployeeContactRepository
        Private _employeeTimesSummaries As EmployeeTimeSummariesRepository
        Private _worktimes As WorktimesRepository
        Private _listTasks As ListTaskRepository
        Private _events As EventsRepository
        Private _reservationSeatingPlans As ReservationSeatingPlansRepository
        Private _roomConditions As RoomConditionsRepository
        Private _roomReservations As RoomReservationsRepository
        Private _seatingPlans As SeatingPlansRepository
        Private _specialDays As SpecialDaysRepository
        Private _companyboard As Repositories.Solrotro.Companyboard.CompanyboardRepository
        Private _requiredTimes As RequiredTimesRepository
        Private _employmentRights As Repositories.Employments.EmploymentRightsRepository
        Private _teamMembers As TeamMemberRepository
        Private _taskFolderMembers As FolderMembershipsRepository
        Private _visibilities As VisibilitiesRepository
        Private _taskSummaries As TaskSummariesRepository
        Private _reservedRooms As ReservedRoomsRepository
        Private _basefolders As BaseFoldersRepository
        Private _bookingAccounts As Repositories.Cashbook.BookingAccountsRepository
        Private _bookings As Repositories.Cashbook.BookingsRepository
        Private _lorvatorAccounts As Repositories.Cashbook.LorvatorAccountsRepository
        Private _moneyAccounts As Repositories.Cashbook.MoneyAccountsRepository
        Private _activities As ActivitiesRepository
        ''' <summary>
        ''' The constructor passes this instance to _freePlans and _planning. Because the field is
        ''' not ReadOnly, assigning it again later would not change the instance those two were
        ''' given.
        ''' </summary>
        Private _plans As Repositories.Plans.PlansRepository
        Private _templates As Repositories.Plans.TemplatesRepository
        Private _workplaces As WorkplacesRepository
        Private _freePlans As Repositories.Plans.FreePlansRepository
        Private _dayInfos As Repositories.Plans.DayInfos.DayInfoRepository
        Private _planning As Repositories.Plans.Planning.PlanningRepository
        Private _useRequests As Repositories.UseRequests.UseRequestsRepository
        Private _mails As MailsRepository
        ''' <summary>
        ''' Backed by the LiteDB store rather than the Entities context. It is written by
        ''' SaveLocalChanges through SaveChanges(database), never by the context overload.
        ''' </summary>
        Private _localMails As LocalMailsRepository
        Private _localMailServers As LocalMailServerRepository
        ''' <summary>
        ''' Exposed through Assignments under a mail-server assignment interface. Like the other two
        ''' LiteDB-backed fields, it is set only when the constructor was given a local database
        ''' factory.
        ''' </summary>
        Private _assignments As LocalEmploymentMailServerAssignmentsRepository

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Private, so callers reach this repository only through
        ''' ISolrotroUnitOfWork.CustomerProjects and not through the class itself.
        ''' </summary>
        Private ReadOnly Property CustomerProjects As Models.CustomerManagement.ICustomerProjectRepository _
            Implements ISolrotroUnitOfWork.CustomerProjects
            Get
                ' Returns the CustomerManagement repository in _customerProjects.
                ' SaveChanges(context) stages it and ClearChanges clears it, just like the
                ' publicly exposed repositories.
                Return _customerProjects
            End Get
        End Property

        Public ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository Implements ISolrotroUnitOfWork.Employments, Models.TreeLists.ITreeListUnitOfWork.Employments
            Get
                ' Both ISolrotroUnitOfWork.Employments and the tree-list unit of work's
                ' Employments return this one Feeds instance. Tree-list code and other callers
                ' therefore work on the same repository object.
                Return _employments
            End Get
        End Property

        Public ReadOnly Property Feeds As Models.Feeds.IFeedsRepository Implements ISolrotroUnitOfWork.Feeds, Models.MeetingManagement.IMeetingsUnitOfWork.Feeds
            Get
                ' The meetings unit of work reaches feeds through this same instance. Feeds staged
                ' by meeting code are therefore committed by this unit's SaveChanges in the same
                ' context as everything else.
                Return _feeds
            End Get
        End Property

        Public ReadOnly Property FeedStickers As Models.Feeds.IFeedStickersRepository Implements ISolrotroUnitOfWork.FeedStickers
            Get
                Return _feedStickers
            End Get
        End Property

        Public ReadOnly Property SolrotroMeetings As Models.Solrotro.IMeetingsRepository _
            Implements Models.Solrotro.ISolrotroUnitOfWork.SolrotroMeetings
            Get
                ' Returns _meetings, the Solrotro meetings repository. The MeetingManagement
                ' meetings repository of a different type is reached only through the meetings
                ' unit of work interface.
                Return _meetings
            End Get
        End Property

        Public ReadOnly Property Readmarks As Models.Common.IReadMarksRepository _
            Implements ISolrotroUnitOfWork.Readmarks, ITaskUnitOfWork.ReadMarks
            Get
                ' The two interfaces spell the member Readmarks and ReadMarks. Both map to this
                ' property and so to the single _readMarks instance, which is staged and cleared
                ' once.
                Return _readMarks
            End Get
        End Property

        Public ReadOnly Property Receivers As Models.Common.IReceiversRepository _
            Implements ISolrotroUnitOfWork.Receivers
            Get
                Return _receivers
            End Get
        End Property

        Public ReadOnly Property Tasks As Models.TaskManagement.ITasksRepository Implements ISolrotroUnitOfWork.Tasks, ITaskUnitOfWork.Tasks, IFlatTaskUnitOfWork.TaskRepository
            Get
                ' Three interface members, including the flat task unit of work's TaskRepository,
                ' return this one TaskManagement instance. Tasks staged through any of them are
                ' staged together by the single _tasks call in SaveChanges(context).
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property States As Models.Common.IStatesRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.States, ITaskUnitOfWork.States, IFlatTaskUnitOfWork.States, ISolrotroUnitOfWork.States
            Get
                ' Four unit-of-work interfaces share _states. A single ClearChanges call on that
                ' instance discards states staged through any of them, and a single SaveChanges
                ' call stages them all.
                Return _states
            End Get
        End Property

        Public ReadOnly Property Stickers As Models.Common.IStickersRepository _
            Implements ISolrotroUnitOfWork.Stickers
            Get
                Return _stickers
            End Get
        End Property

        Public ReadOnly Property CustomerProjectMember As Models.Solrotro.ICustomerProjectMemberRepository _
            Implements ISolrotroUnitOfWork.CustomerProjectMember
            Get
                Return _customerProjectMember
            End Get
        End Property

        Public ReadOnly Property Bucket As Models.ScrumBuckets.IScrumBucketUnitOfWork Implements ISolrotroUnitOfWork.Bucket
            Get
                ' Returns the nested scrum bucket unit of work, which the constructor built over
                ' the same context factory as every other repository here.
                Return _bucket
            End Get
        End Property

        Public ReadOnly Property MyDayAppointment As Models.Solrotro.IMyDayAppointmentRepository _
            Implements ISolrotroUnitOfWork.MyDayAppointment
            Get
                Return _myDayAppointment
            End Get
        End Property

        Private ReadOnly Property TaskContext As Models.TaskManagement.ITaskContextsRepository Implements ISolrotroUnitOfWork.TaskContext, ITaskUnitOfWork.TaskContext
            Get
                ' Private, so task contexts are reachable only through
                ' ISolrotroUnitOfWork.TaskContext and ITaskUnitOfWork.TaskContext. Both return the
                ' same _taskContext instance.
                Return _taskContext
            End Get
        End Property

        Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.Notes, ITaskUnitOfWork.Notes, ISolrotroUnitOfWork.Notes, IFlatTaskUnitOfWork.NotesRepository
            Get
                ' Four interfaces, among them the meetings, task and flat task units of work,
                ' share _notes. A note staged from meeting code is committed by the same
                ' _notes.SaveChanges call as one staged from task code.
                Return _notes
            End Get
        End Property

        Public ReadOnly Property Documents As Models.Documents.IDocumentsUnitOfWork Implements Models.MeetingManagement.IMeetingsUnitOfWork.Documents, ISolrotroUnitOfWork.Documents, IFlatTaskUnitOfWork.DocumentsRepository
            Get
                ' Returns the nested documents unit of work as a whole. SaveChanges(context) and
                ' ClearChanges call it once, and it passes the work on to its own repositories.
                Return _documents
            End Get
        End Property

        Public ReadOnly Property Customer As Models.CustomerManagement.ICustomersRepository _
            Implements ISolrotroUnitOfWork.Customer
            Get
                Return _customer
            End Get
        End Property

        Public ReadOnly Property Pins As Models.Pins.IPinUnitOfWork _
            Implements ISolrotroUnitOfWork.Pins
            Get
                Return _pin
            End Get
        End Property

        ''' <summary>
        ''' Three interface members across two interfaces return _typ. The plural spellings Typs and
        ''' Types both exist on ISolrotroUnitOfWork, and both lead to the same instance.
        ''' </summary>
        Public ReadOnly Property Typs As Models.Common.ITypesRepository Implements ISolrotroUnitOfWork.Typs, ISolrotroUnitOfWork.Types, Models.TreeLists.ITreeListUnitOfWork.Types
            Get
                Return _typ
            End Get
        End Property

        Public ReadOnly Property Categorys As Models.Common.ICategoriesRepository Implements ISolrotroUnitOfWork.Categorys, Models.Documents.IDocumentsUnitOfWork.Categorys, IFlatTaskUnitOfWork.Categories, ITaskUnitOfWork.Categories, Models.Rooms.IRoomsUnitOfWork.Categories, Models.Cashbook.IBookingsUnitOfWork.Categories, Models.MeetingManagement.IMeetingsUnitOfWork.Categories
            Get
                ' Seven members on seven unit-of-work interfaces, from documents to rooms,
                ' cashbook bookings and meetings, all return the single _category instance.
                ' Categories staged through any of these views of the object are staged and
                ' cleared by one call each.
                Return _category
            End Get
        End Property

        Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.Groups, Models.Documents.IDocumentsUnitOfWork.Groups, Models.Rooms.IRoomsUnitOfWork.Groups, Models.Cashbook.IBookingsUnitOfWork.Groups, ISolrotroUnitOfWork.Groups
            Get
                ' Five interfaces share _group. A group staged through the rooms view and one
                ' staged through the cashbook view land in the same repository and are committed
                ' in the same context.
                Return _group
            End Get
        End Property

        Public ReadOnly Property Notifications As Models.Notifications.INotificationRepository _
            Implements ISolrotroUnitOfWork.Notifications
            Get
                Return _notification
            End Get
        End Property

        Public ReadOnly Property SimpleList As Models.SimpleList.ISimpleListUnitOfWork Implements IFlatTaskUnitOfWork.SimpleList, ISolrotroUnitOfWork.SimpleList
            Get
                ' Returns the nested simple list unit of work. SaveChanges(context) and
                ' ClearChanges each call it once, and it handles its own repositories.
                Return _simpleList
            End Get
        End Property

        Public ReadOnly Property CustomerProjectTasks As Models.Solrotro.ICustomerProjectTasksRepository _
            Implements ISolrotroUnitOfWork.CustomerProjectTasks
            Get
                Return _customerProjectTasks
            End Get
        End Property

        Public ReadOnly Property MeetingParticipations As Models.Solrotro.IEmploymentMeetingsRepository _
            Implements ISolrotroUnitOfWork.MeetingParticipations
            Get
                Return _meetingParticipations
            End Get
        End Property

        Public ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements Models.Rooms.IRoomsUnitOfWork.Holidays, ISolrotroUnitOfWork.Holidays
            Get
                Return _holidays
            End Get
        End Property

        Public ReadOnly Property MeetingAlternatives As Models.MeetingManagement.IMeetingAlternativesRepository _
            Implements ISolrotroUnitOfWork.MeetingAlternatives
            Get
                Return _meetingAlternatives
            End Get
        End Property

        Public ReadOnly Property MeetingAlternativesVotingsRepository As Models.MeetingManagement.IAlternativeVotingsRepository Implements ISolrotroUnitOfWork.MeetingAlternativesVotingsRepository
            Get
                Return _meetingAlternativesVotings
            End Get
        End Property

        Public ReadOnly Property SettingsUnitOfWork As Models.Common.ISettingsRepository Implements ISolrotroUnitOfWork.SettingsUnitOfWork
            Get
                ' Returns a settings repository, not a nested unit of work, despite the member
                ' name. It is staged and cleared with the other repositories.
                Return _settings
            End Get
        End Property

        Public ReadOnly Property TaskHistoryEntries As Models.TaskManagement.ITaskHistoryEntriesRepository _
            Implements ISolrotroUnitOfWork.TaskHistoryEntries, IFlatTaskUnitOfWork.History, ITaskUnitOfWork.HistoryEntries
            Get
                ' Three names on three interfaces, including History on the flat task unit of work
                ' and HistoryEntries on the task unit of work, return the one _taskHistoryEntries
                ' instance.
                Return _taskHistoryEntries
            End Get
        End Property

        Public ReadOnly Property Sprints As Models.TaskManagement.ISprintsRepository Implements ISolrotroUnitOfWork.Sprints, ITaskUnitOfWork.Sprints
            Get
                Return _sprints
            End Get
        End Property

        Public ReadOnly Property SprintParticipants As Models.TaskManagement.ISprintParticipantsRepository _
            Implements ISolrotroUnitOfWork.SprintParticipants
            Get
                Return _sprintParticipants
            End Get
        End Property

        Public ReadOnly Property TaskBoardRepository As Models.Solrotro.Tasks.ITaskBoardRepository Implements ISolrotroUnitOfWork.TaskBoardRepository
            Get
                Return _taskBoardRepository
            End Get
        End Property

        Public ReadOnly Property ViewsRepository As Models.Common.IViewsRepository Implements ISolrotroUnitOfWork.ViewsRepository, ISolrotroUnitOfWork.Views
            Get
                ' Both ViewsRepository and Views of ISolrotroUnitOfWork map here, so the two names
                ' share the one _views instance that is saved and cleared.
                Return _views
            End Get
        End Property

        Public ReadOnly Property TaskFolders As Models.TaskManagement.ITaskFoldersRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.TaskFolders, ITaskUnitOfWork.TaskFolders, ISolrotroUnitOfWork.TaskFolders
            Get
                ' Meetings, task and this unit's interface all reach task folders through
                ' _taskFolders. Folder memberships are held separately in _taskFolderMembers, and
                ' each has its own save and clear call.
                Return _taskFolders
            End Get
        End Property

        Public ReadOnly Property Absences As Models.Employees.IAbsencesRepository _
            Implements ISolrotroUnitOfWork.Absences
            Get
                Return _absenceRepository
            End Get
        End Property

        Public ReadOnly Property Teams As Models.Organization.ITeamsRepository _
            Implements ISolrotroUnitOfWork.Teams
            Get
                Return _team
            End Get
        End Property

        Public ReadOnly Property Lists As Models.TreeLists.ITreeListRepository _
            Implements ISolrotroUnitOfWork.Lists
            Get
                Return _treeLists
            End Get
        End Property

        Public ReadOnly Property Items As Models.TreeLists.ITreeListItemRepository _
            Implements ISolrotroUnitOfWork.Items
            Get
                Return _treeItems
            End Get
        End Property

        Public ReadOnly Property Remindings As Models.Remindings.IRemindingsRepository Implements IFlatTaskUnitOfWork.Remindings, ISolrotroUnitOfWork.Remindings
            Get
                ' The flat task unit of work and this unit share the one _remindings instance. It
                ' is a different type from the reminders repository in _reminders.
                Return _remindings
            End Get
        End Property

        Public ReadOnly Property Alternatives As Models.MeetingManagement.IMeetingAlternativesRepository _
            Implements ISolrotroUnitOfWork.Alternatives
            Get
                Return _alternatives
            End Get
        End Property

        Public ReadOnly Property AlternativeVotings As Models.MeetingManagement.IAlternativeVotingsRepository _
            Implements ISolrotroUnitOfWork.AlternativeVotings
            Get
                Return _alternativeVotings
            End Get
        End Property

        Public ReadOnly Property Attachments As Models.Documents.IAttachmentsRepository Implements Models.Documents.IDocumentsUnitOfWork.Attachments, Models.MeetingManagement.IMeetingsUnitOfWork.Attachments
            Get
                ' Public on the class but listed under neither this unit's interface nor any other
                ' besides the documents and meetings interfaces. Code reaches it through one of
                ' those two or through the class itself.
                Return _attachments
            End Get
        End Property

        Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.Businesses, IFlatTaskUnitOfWork.Businesses, Models.Plans.IPlansUnitOfWork.Businesses, ISolrotroUnitOfWork.Businesses
            Get
                ' Four interfaces, including the plans unit of work, share _businesses.
                ' Departments follow the same pattern just below with _departments.
                Return _businesses
            End Get
        End Property

        Public ReadOnly Property Companies As Models.Assignment.ICompaniesRepository _
            Implements ISolrotroUnitOfWork.Companies
            Get
                Return _companies
            End Get
        End Property

        Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements Models.MeetingManagement.IMeetingsUnitOfWork.Departments, IFlatTaskUnitOfWork.Departments, Models.Plans.IPlansUnitOfWork.Departments, ISolrotroUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of Models.MeetingManagement.IMeetingsUnitOfWork.Meetings. It returns _meetingsRepository,
        ''' a different instance and type from the _meetings exposed as SolrotroMeetings.
        ''' </summary>
        Private ReadOnly Property Meetings As Models.MeetingManagement.IMeetingsRepository _
            Implements Models.MeetingManagement.IMeetingsUnitOfWork.Meetings
            Get
                ' SaveChanges and ClearChanges reach this repository under its field name,
                ' _meetingsRepository.
                Return _meetingsRepository
            End Get
        End Property

        Public ReadOnly Property Participants As Models.MeetingManagement.IParticipantsRepository Implements Models.Common.IProtocolsUnitOfWork.Participants, ISolrotroUnitOfWork.Participants
            Get
                ' The protocols unit of work and this unit share _participants. Participants added
                ' while writing a protocol are staged by the same call as those added elsewhere.
                Return _participants
            End Get
        End Property

        Public ReadOnly Property Polls As Models.MeetingManagement.IMeetingPollsRepository _
            Implements ISolrotroUnitOfWork.Polls
            Get
                Return _polls
            End Get
        End Property

        Public ReadOnly Property PollOptions As Models.MeetingManagement.IMeetingPollOptionsRepository _
            Implements ISolrotroUnitOfWork.PollOptions
            Get
                Return _pollOptions
            End Get
        End Property

        Public ReadOnly Property PollVotes As Models.MeetingManagement.IMeetingPollVotesRepository _
            Implements ISolrotroUnitOfWork.PollVotes
            Get
                Return _pollVotes
            End Get
        End Property

        Public ReadOnly Property Protocols As Models.Common.IProtocolsRepository Implements Models.Common.IProtocolsUnitOfWork.Protocols, ISolrotroUnitOfWork.Protocols
            Get
                ' Shared by the protocols unit of work and this unit, so protocols and their
                ' participants are both staged into the one context that SaveChanges commits.
                Return _protocols
            End Get
        End Property

        ''' <summary>
        ''' A private member that implements Models.MeetingManagement.IMeetingsUnitOfWork.Tasks. It is reachable only through
        ''' that interface, which keeps it from clashing with the public Tasks property of a
        ''' different type.
        ''' </summary>
        Private ReadOnly Property IMeetingsUnitOfWork_Tasks As Models.MeetingManagement.IMeetingTasksRepository _
            Implements Models.MeetingManagement.IMeetingsUnitOfWork.Tasks
            Get
                Return _meetingTasks
            End Get
        End Property

        Public ReadOnly Property Tops As Models.MeetingManagement.ITopsRepository _
            Implements ISolrotroUnitOfWork.Tops
            Get
                Return _tops
            End Get
        End Property

        Public ReadOnly Property CustomerAddresses As Models.CustomerManagement.ICustomerAddressesRepository _
            Implements ISolrotroUnitOfWork.CustomerAddresses
            Get
                Return _customerAddresses
            End Get
        End Property

        Public ReadOnly Property CustomerList As Models.CustomerManagement.ICustomerListRepository _
            Implements ISolrotroUnitOfWork.CustomerList, ITaskUnitOfWork.Customers
            Get
                ' Also answers ITaskUnitOfWork.Customers. Task code therefore reads customers
                ' through the data-access class in _customerList, not through the customers
                ' repository in _customer.
                Return _customerList
            End Get
        End Property

        Public ReadOnly Property Reservations As Models.MeetingManagement.IMeetingReservationsRepository _
            Implements ISolrotroUnitOfWork.Reservations
            Get
                Return _reservations
            End Get
        End Property

        ''' <summary>
        ''' Implements Models.MeetingManagement.IMeetingsUnitOfWork.Employments privately. It returns _meetingEmployment, not
        ''' _employments, because the two interfaces expect different repository types under the
        ''' same name.
        ''' </summary>
        Private ReadOnly Property IMeetingsUnitOfWork_Employments As Models.Employees.IEmploymentsRepository _
            Implements Models.MeetingManagement.IMeetingsUnitOfWork.Employments, Models.Common.IProtocolsUnitOfWork.Employment
            Get
                ' The protocols unit of work's Employment member maps here as well, so meeting and
                ' protocol code share this one Employees instance.
                Return _meetingEmployment
            End Get
        End Property

        Public ReadOnly Property MeetingListRepository As Models.MeetingManagement.IMeetingListRepository _
            Implements ISolrotroUnitOfWork.MeetingListRepository, Models.Rooms.IRoomsUnitOfWork.ListMeetings
            Get
                ' Also answers ListMeetings of the rooms unit of work, so rooms code and meeting
                ' list callers use the one _meetingList instance.
                Return _meetingList
            End Get
        End Property

        Public ReadOnly Property ServiceTrips As Models.ServiceTrips.IServiceTripUnitOfWork _
            Implements ISolrotroUnitOfWork.ServiceTrips
            Get
                Return _serviceTrips
            End Get
        End Property

        Public ReadOnly Property Rooms As Models.Rooms.IRoomsUnitOfWork Implements Models.MeetingManagement.IMeetingsUnitOfWork.Rooms
            Get
                ' Only the meetings interface exposes the nested rooms unit of work. The rooms
                ' interface's own Rooms member instead returns the plain repository through
                ' ReservationRooms.
                Return _rooms
            End Get
        End Property

        ''' <summary>
        ''' Implements IFlatTaskUnitOfWork.Meetings privately, so it does not collide with the
        ''' public SolrotroMeetings or the Models.MeetingManagement.IMeetingsUnitOfWork members.
        ''' </summary>
        Private ReadOnly Property IFlatTaskUnitOfWork_Meetings As Models.TaskManagement.ITaskMeetingsRepository _
            Implements IFlatTaskUnitOfWork.Meetings, ITaskUnitOfWork.MeetingLinks
            Get
                ' Also answers ITaskUnitOfWork.MeetingLinks. Both names hand out the one
                ' MeetingLinksRepository that SaveChanges(context) stages.
                Return _taskMeetings
            End Get
        End Property

        Public ReadOnly Property Actions As Models.TaskManagement.ITaskActionsRepository Implements IFlatTaskUnitOfWork.Actions, ISolrotroUnitOfWork.Actions
            Get
                ' The flat task unit of work and this unit share _taskActions, which is staged and
                ' cleared once per call.
                Return _taskActions
            End Get
        End Property

        ''' <summary>
        ''' Exposed only as a read-only repository, so it holds no pending changes. That is why it
        ''' appears in neither SaveChanges nor ClearChanges.
        ''' </summary>
        Private ReadOnly Property ITaskUnitOfWork_CustomerProjects As Models.Repositories.IGenericReadOnlyRepository(Of Models.Feeds.CustomerProject, Guid) _
            Implements Models.TaskManagement.ITaskUnitOfWork.CustomerProjects
            Get
                Return _taskCustomerProjects
            End Get
        End Property

        Public ReadOnly Property ProjectRights As Models.TaskManagement.IProjectRightsRepository _
            Implements ISolrotroUnitOfWork.ProjectRights
            Get
                Return _projectRights
            End Get
        End Property

        Public ReadOnly Property Reminders As Models.Common.IRemindersRepository _
            Implements ISolrotroUnitOfWork.Reminders
            Get
                Return _reminders
            End Get
        End Property

        Public ReadOnly Property Tags As Models.TaskManagement.ITagsRepository _
            Implements ISolrotroUnitOfWork.Tags
            Get
                Return _tags
            End Get
        End Property

        Public ReadOnly Property TaskTemplateActions As Models.Repositories.IGenericRepository(Of Models.TaskManagement.TaskTemplateAction) _
            Implements ISolrotroUnitOfWork.TaskTemplateActions
            Get
                ' Typed as the generic repository of TaskTemplateAction rather than as a dedicated
                ' interface. The two template properties below follow the same pattern for
                ' TaskTemplate and Visibility.
                Return _taskTemplateActions
            End Get
        End Property

        Public ReadOnly Property TaskTemplates As Models.Repositories.IGenericRepository(Of Models.TaskManagement.TaskTemplate) _
            Implements ISolrotroUnitOfWork.TaskTemplates
            Get
                Return _taskTemplates
            End Get
        End Property

        Public ReadOnly Property TaskTemplateVisibilities As Models.Repositories.IGenericRepository(Of Models.Common.Visibility) _
            Implements ISolrotroUnitOfWork.TaskTemplateVisibilities
            Get
                Return _taskTemplateVisibilities
            End Get
        End Property

        Public ReadOnly Property VersionInfo As Models.TaskManagement.IVersionInfoRepository Implements IFlatTaskUnitOfWork.VersionInfo, ISolrotroUnitOfWork.VersionInfo
            Get
                ' The flat task unit of work and this unit share _versionInfo, which is included
                ' in both SaveChanges(context) and ClearChanges.
                Return _versionInfo
            End Get
        End Property

        ''' <summary>
        ''' Returns the same _team instance as Teams. Changes staged through ITaskUnitOfWork.Teams
        ''' are therefore saved and cleared together with those made through Teams.
        ''' </summary>
        Private ReadOnly Property ITaskUnitOfWork_Teams As Models.Repositories.IGenericRepository(Of Models.Organization.Team) _
            Implements Models.TaskManagement.ITaskUnitOfWork.Teams
            Get
                Return _team
            End Get
        End Property

        Public ReadOnly Property DocumentsEmployments As Models.EmployeePortal.IEmploymentsRepository _
            Implements ISolrotroUnitOfWork.DocumentsEmployments
            Get
                Return _documentEmployments
            End Get
        End Property

        Public ReadOnly Property ReservationBook As Models.ReservationBook.IReservationBookRepository Implements Models.ReservationBook.IReservationBookUnitOfWork.ReservationBook, ISolrotroUnitOfWork.ReservationBook
            Get
                ' The reservation book unit of work and this unit share the one _reservationBook
                ' instance.
                Return _reservationBook
            End Get
        End Property

        Private ReadOnly Property ReservationRooms As Models.Rooms.IRoomsRepository Implements Models.Rooms.IRoomsUnitOfWork.Rooms, Models.ReservationBook.IReservationBookUnitOfWork.RoomsList
            Get
                ' Private, so the plain rooms repository is reached only as Rooms of the rooms
                ' interface or RoomsList of the reservation book interface. Both names return
                ' _reservationRooms.
                Return _reservationRooms
            End Get
        End Property

        Public ReadOnly Property EditEmployee As Models.EmployeesAdministration.Employee.IEmployeeRepository _
            Implements ISolrotroUnitOfWork.EditEmployee
            Get
                Return _editEmployee
            End Get
        End Property

        Public ReadOnly Property EditEmployeeAddresses As Models.EmployeesAdministration.Employee.IAddressRepository _
            Implements ISolrotroUnitOfWork.EditEmployeeAddresses
            Get
                Return _editEmployeeAddresses
            End Get
        End Property

        Public ReadOnly Property EditEmployeeContacts As Models.EmployeesAdministration.Employee.IContactRepository _
            Implements ISolrotroUnitOfWork.EditEmployeeContacts
            Get
                Return _editEmployeeContacts
            End Get
        End Property

        Public ReadOnly Property EmployeeTimesSummaries As Models.Employees.IEmployeeTimeSummariesRepository _
            Implements ISolrotroUnitOfWork.EmployeeTimesSummaries
            Get
                Return _employeeTimesSummaries
            End Get
        End Property

        Public ReadOnly Property Worktimes As Models.Employees.IWorktimesRepository _
            Implements ISolrotroUnitOfWork.Worktimes
            Get
                Return _worktimes
            End Get
        End Property

        Public ReadOnly Property ListTasks As Models.TaskManagement.IListTaskRepository _
            Implements ISolrotroUnitOfWork.ListTasks
            Get
                Return _listTasks
            End Get
        End Property

        Public ReadOnly Property Events As Models.Events.IEventsRepository _
            Implements ISolrotroUnitOfWork.Events
            Get
                Return _events
            End Get
        End Property

        Public ReadOnly Property ReservationSeatingPlans As Models.Rooms.IReservationSeatingPlansRepository _
            Implements ISolrotroUnitOfWork.ReservationSeatingPlans
            Get
                Return _reservationSeatingPlans
            End Get
        End Property

        Public ReadOnly Property RoomConditions As Models.Rooms.IRoomConditionsRepository _
            Implements ISolrotroUnitOfWork.RoomConditions
            Get
                Return _roomConditions
            End Get
        End Property

        Public ReadOnly Property RoomReservations As Models.Rooms.IRoomReservationsRepository _
            Implements ISolrotroUnitOfWork.RoomReservations
            Get
                Return _roomReservations
            End Get
        End Property

        Public ReadOnly Property SeatingPlans As Models.Rooms.ISeatingPlansRepository _
            Implements ISolrotroUnitOfWork.SeatingPlans
            Get
                Return _seatingPlans
            End Get
        End Property

        Public ReadOnly Property SpecialDays As Models.Common.ISpecialDaysRepository _
            Implements ISolrotroUnitOfWork.SpecialDays
            Get
                Return _specialDays
            End Get
        End Property

        Public ReadOnly Property Companyboard As Models.Solrotro.Companyboard.ICompanyboardRepository _
            Implements ISolrotroUnitOfWork.Companyboard
            Get
                Return _companyboard
            End Get
        End Property

        Public ReadOnly Property RequiredTimes As Models.Employees.IRequiredTimesRepository _
            Implements ISolrotroUnitOfWork.RequiredTimes
            Get
                Return _requiredTimes
            End Get
        End Property

        Public ReadOnly Property EmploymentRights As Models.EmploymentRights.IEmploymentRightsRepository _
            Implements ISolrotroUnitOfWork.EmploymentRights
            Get
                Return _employmentRights
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the unit of work was constructed without a local database factory.
        ''' </summary>
        Public ReadOnly Property LocalMails As Models.Mails.ILocalMailsRepository _
            Implements ISolrotroUnitOfWork.LocalMails
            Get
                Return _localMails
            End Get
        End Property

        ''' <summary>
        ''' Returns the local mail server repository. It is Nothing when no local database factory
        ''' was given.
        ''' </summary>
        Public ReadOnly Property Server As Models.Mails.IMailServerRepository _
            Implements ISolrotroUnitOfWork.Server
            Get
                Return _localMailServers
            End Get
        End Property

        Public ReadOnly Property Mails As Models.Mails.IMailsRepository _
            Implements ISolrotroUnitOfWork.Mails
            Get
                Return _mails
            End Get
        End Property

        ''' <summary>
        ''' Nothing when no local database factory was given, like LocalMails and Server.
        ''' </summary>
        Public ReadOnly Property Assignments As Models.Mails.IEmploymentMailServerAssignment _
            Implements ISolrotroUnitOfWork.Assignments
            Get
                Return _assignments
            End Get
        End Property

        Public ReadOnly Property TeamMembers As Models.Organization.ITeamMemberRepository _
            Implements ISolrotroUnitOfWork.TeamMembers
            Get
                Return _teamMembers
            End Get
        End Property

        Public ReadOnly Property TaskFolderMembers As Models.TaskManagement.ITaskFoldersMembersRepository _
            Implements ISolrotroUnitOfWork.TaskFolderMembers
            Get
                Return _taskFolderMembers
            End Get
        End Property

        Public ReadOnly Property Visibilities As Models.Common.IVisibilitiesRepository _
            Implements ISolrotroUnitOfWork.Visibilities
            Get
                Return _visibilities
            End Get
        End Property

        Public ReadOnly Property TaskSummaries As Models.TaskManagement.ITaskSummariesRepository _
            Implements ISolrotroUnitOfWork.TaskSummaries
            Get
                Return _taskSummaries
            End Get
        End Property

        Public ReadOnly Property ReservedRooms As Models.Rooms.IReservedRoomsRepository _
            Implements ISolrotroUnitOfWork.ReservedRooms
            Get
                Return _reservedRooms
            End Get
        End Property

        Public ReadOnly Property Basefolders As Models.Documents.IBaseFoldersRepository _
            Implements ISolrotroUnitOfWork.Basefolders
            Get
                Return _basefolders
            End Get
        End Property

        Public ReadOnly Property BookingAccounts As Models.Cashbook.IBookingAccountsRepository _
            Implements ISolrotroUnitOfWork.BookingAccounts
            Get
                ' The four cashbook repositories are separate instances, but SaveChanges stages
                ' all of them into the same context. For example, a new booking and a new booking
                ' account are committed in one Entity Framework SaveChanges call.
                Return _bookingAccounts
            End Get
        End Property

        Public ReadOnly Property Bookings As Models.Cashbook.IBookingsRepository _
            Implements ISolrotroUnitOfWork.Bookings
            Get
                Return _bookings
            End Get
        End Property

        Public ReadOnly Property LorvatorAccounts As Models.Cashbook.ILorvatorAccountsRepository _
            Implements ISolrotroUnitOfWork.LorvatorAccounts
            Get
                Return _lorvatorAccounts
            End Get
        End Property

        Public ReadOnly Property MoneyAccounts As Models.Cashbook.IMoneyAccountsRepository _
            Implements ISolrotroUnitOfWork.MoneyAccounts
            Get
                Return _moneyAccounts
            End Get
        End Property

        Public ReadOnly Property Activities As Models.Assignment.IActivitiesRepository _
            Implements ISolrotroUnitOfWork.Activities
            Get
                Return _activities
            End Get
        End Property

        Public ReadOnly Property Plans As Models.Plans.IPlansRepository _
            Implements ISolrotroUnitOfWork.Plans
            Get
                ' Returns the instance that FreePlans and Planning were built with, so plans
                ' staged through any of the three properties sit in this one repository.
                Return _plans
            End Get
        End Property

        Public ReadOnly Property Templates As Models.Plans.ITemplatesRepository _
            Implements ISolrotroUnitOfWork.Templates
            Get
                Return _templates
            End Get
        End Property

        Public ReadOnly Property Workplaces As Models.Assignment.IWorkplacesRepository _
            Implements ISolrotroUnitOfWork.Workplaces
            Get
                Return _workplaces
            End Get
        End Property

        Public ReadOnly Property FreePlans As Models.Plans.IFreePlansRepository _
            Implements ISolrotroUnitOfWork.FreePlans
            Get
                ' Built around _plans, so the plans it stages are held by that shared instance.
                Return _freePlans
            End Get
        End Property

        Public ReadOnly Property DayInfos As Models.Plans.DayInfos.IDayInfoRepository _
            Implements ISolrotroUnitOfWork.DayInfos
            Get
                Return _dayInfos
            End Get
        End Property

        Public ReadOnly Property Planning As Models.Plans.Planning.IPlanningRepository _
            Implements ISolrotroUnitOfWork.Planning
            Get
                ' Like FreePlans, this repository was constructed with the shared _plans instance.
                Return _planning
            End Get
        End Property

        Public ReadOnly Property UseRequests As Models.UseRequests.IUseRequestsRepository _
            Implements ISolrotroUnitOfWork.UseRequests
            Get
                Return _useRequests
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The constructor only stores the two delegates and hands contextFactory to every
        ''' repository. It does not call either factory itself.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities), localDbFactory As Func(Of LiteDatabase))
            ' The context factory is required because every repository below is built from it and
            ' SaveChanges invokes it. The local database factory may be Nothing.
            If contextFactory Is Nothing Then
                ' Failing before any field is set means no instance ever exists without a context
                ' factory. SaveChanges relies on that when it invokes _contextFactory without a
                ' check.
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
            ' Stored even when it is Nothing. SaveLocalChanges tests this field, and so does the
            ' check at the end of this constructor that decides whether the local mail
            ' repositories are created.
            _localDbFactory = localDbFactory

            ' Every repository and nested unit of work gets the same context factory rather than a
            ' context. That keeps them on one database, so SaveChanges can stage all of them into
            ' a single context.
            _bucket = New ScrumBucketUnitOfWork(contextFactory)
            _customerProjectMember = New CustomerProjectMemberRepository(contextFactory)
            _customerProjects = New Repositories.CustomerManagement.CustomerProjectsRepository(contextFactory)
            _employments = New Repositories.Feeds.EmploymentsRepository(contextFactory)
            _feeds = New FeedsRepository(contextFactory)
            _feedStickers = New FeedStickersRepository(contextFactory)
            ' The extra parentheses only turn the argument into an expression. The repository
            ' receives the same delegate as every other one.
            _meetings = New Repositories.Solrotro.MeetingsRepository((contextFactory))
            _myDayAppointment = New Repositories.Solrotro.MyDayAppointmentRepository(contextFactory)

            _notes = New NotesRepository(contextFactory)
            _readMarks = New ReadMarksRepository(contextFactory)
            _receivers = New ReceiversRepository(contextFactory)
            _states = New StatesRepository(contextFactory)
            _stickers = New StickersRepository(contextFactory)


            _taskContext = New TaskContextsRepository(contextFactory)
            ' _documents is one of several nested units of work created here, along with _bucket,
            ' _pin, _simpleList, _serviceTrips and _rooms. Each takes the factory exactly like a
            ' plain repository.
            _documents = New DocumentsUnitOfWork(contextFactory)
            _customer = New Repositories.CustomerManagement.CustomersRepository(contextFactory)
            _typ = New TypesRepository(contextFactory)
            _pin = New PinsUnitOfWork(contextFactory)
            _category = New CategoriesRepository(contextFactory)
            _group = New GroupsRepository(contextFactory)
            _notification = New NotificationRepository(contextFactory)
            _simpleList = New SimpleListUnitOfWork(contextFactory)
            _customerProjectTasks = New CustomerProjectTasksRepository(contextFactory)
            _meetingParticipations = New EmploymentMeetingsRepository(contextFactory)
            _holidays = New HolidaysRepository(contextFactory)
            ' _meetingAlternatives and _meetingAlternativesVotings are separate instances from
            ' _alternatives and _alternativeVotings, created below. Changes staged through one
            ' pair are tracked apart from the other pair.
            _meetingAlternatives = New MeetingAlternativesRepository(contextFactory)
            _meetingAlternativesVotings = New AlternativesVotingsRepository(contextFactory)
            _settings = New SettingsRepository(contextFactory)
            _taskHistoryEntries = New HistoryEntriesRepository(contextFactory)
            _sprints = New SprintsRepository(contextFactory)
            _sprintParticipants = New SprintParticipantRepository(contextFactory)
            _taskBoardRepository = New Repositories.Solrotro.Tasks.TaskBoardRepository(contextFactory)
            _views = New Repositories.Common.ViewsRepository(contextFactory)
            _taskFolders = New FoldersRepository(contextFactory)
            _absenceRepository = New AbsencesRepository(contextFactory)
            ' This single instance backs both the public Teams property and the private
            ' ITaskUnitOfWork_Teams property.
            _team = New Repositories.Organization.TeamsRepository(contextFactory)
            _treeLists = New TreeListRepository(contextFactory)
            _treeItems = New TreeListItemRepository(contextFactory)
            _remindings = New Repositories.Remindings.RemindingsRepository(contextFactory)
            ' A second MeetingAlternativesRepository, separate from _meetingAlternatives. This is
            ' the instance exposed as Alternatives and the one saved and cleared below.
            _alternatives = New MeetingAlternativesRepository(contextFactory)
            _alternativeVotings = New AlternativesVotingsRepository(contextFactory)
            _attachments = New AttachmentsRepository(contextFactory)
            _businesses = New BusinessesRepository(contextFactory)
            _companies = New CompaniesRepository(contextFactory)
            _departments = New DepartmentsRepository(contextFactory)
            ' The MeetingManagement meetings repository. The Solrotro meetings repository was
            ' created earlier into _meetings, and the two are different types.
            _meetingsRepository = New Repositories.MeetingManagement.MeetingsRepository(contextFactory)
            _participants = New ParticipantsRepository(contextFactory)
            _pollOptions = New MeetingPollOptionsRepository(contextFactory)
            _polls = New MeetingPollsRepository(contextFactory)
            _pollVotes = New MeetingPollVotesRepository(contextFactory)
            _protocols = New ProtocolsRepository(contextFactory)
            _meetingTasks = New MeetingTasksRepository(contextFactory)
            _tops = New TopsRepository(contextFactory)
            _customerAddresses = New CustomerAddressesRepository(contextFactory)
            ' A data-access class built from the same factory as the repositories. It backs
            ' CustomerList and ITaskUnitOfWork.Customers.
            _customerList = New CustomerListDataAccess(contextFactory)
            _reservations = New MeetingReservationsRepository(contextFactory)
            ' A separate EmploymentsRepository from the Feeds one assigned to _employments. The
            ' two are different types, serving Models.MeetingManagement.IMeetingsUnitOfWork and ISolrotroUnitOfWork
            ' respectively.
            _meetingEmployment = New Repositories.Employees.EmploymentsRepository(contextFactory)
            _meetingList = New Repositories.MeetingManagement.MeetingListRepository(contextFactory)
            _serviceTrips = New ServiceTripUnitOfWork(contextFactory)
            _rooms = New RoomsUnitOfWork(contextFactory)
            _taskMeetings = New MeetingLinksRepository(contextFactory)
            _taskActions = New TaskActionsRepository(contextFactory)
            ' The Feeds customer projects repository, separate from the CustomerManagement one
            ' created earlier into _customerProjects.
            _taskCustomerProjects = New Repositories.Feeds.CustomerProjectsRepository(contextFactory)
            _projectRights = New ProjectRightsRepository(contextFactory)
            _reminders = New RemindersRepository(contextFactory)
            _tags = New TagsRepository(contextFactory)
            _taskTemplateActions = New TaskTemplateActionsRepository(contextFactory)
            _taskTemplates = New TaskTemplatesRepository(contextFactory)
            _taskTemplateVisibilities = New TaskTemplateVisibilitiesRepository(contextFactory)
            _versionInfo = New VersionInfoRepository(contextFactory)
            _tasks = New Repositories.TaskManagement.TasksRepository(contextFactory)
            ' A third employments repository, from the employee portal namespace. Unlike the other
            ' two, it is saved and cleared with the rest.
            _documentEmployments = New Repositories.EmployeePortal.EmploymentsRepository(contextFactory)
            _reservationBook = New Repositories.ReservationBook.ReservationBookRepository(contextFactory)
            ' A plain rooms repository, separate from the RoomsUnitOfWork assigned to _rooms
            ' above.
            _reservationRooms = New Repositories.Rooms.RoomsRepository(contextFactory)
            _editEmployee = New EmployeeRepository(contextFactory)
            _editEmployeeAddresses = New EmployeeAddressRepository(contextFactory)
            _editEmployeeContacts = New EmployeeContactRepository(contextFactory)
            _employeeTimesSummaries = New EmployeeTimeSummariesRepository(contextFactory)
            _worktimes = New WorktimesRepository(contextFactory)
            _listTasks = New ListTaskRepository(contextFactory)
            _events = New EventsRepository(contextFactory)
            _reservationSeatingPlans = New ReservationSeatingPlansRepository(contextFactory)
            _roomConditions = New RoomConditionsRepository(contextFactory)
            _roomReservations = New RoomReservationsRepository(contextFactory)
            _seatingPlans = New SeatingPlansRepository(contextFactory)
            _specialDays = New SpecialDaysRepository(contextFactory)
            _companyboard = New Repositories.Solrotro.Companyboard.CompanyboardRepository(contextFactory)
            _requiredTimes = New RequiredTimesRepository(contextFactory)
            _employmentRights = New Repositories.Employments.EmploymentRightsRepository(contextFactory)
            _teamMembers = New TeamMemberRepository(contextFactory)
            _taskFolderMembers = New FolderMembershipsRepository(contextFactory)
            _visibilities = New VisibilitiesRepository(contextFactory)
            _taskSummaries = New TaskSummariesRepository(contextFactory)
            _reservedRooms = New ReservedRoomsRepository(contextFactory)
            _basefolders = New BaseFoldersRepository(contextFactory)
            _bookingAccounts = New Repositories.Cashbook.BookingAccountsRepository(contextFactory)
            _bookings = New Repositories.Cashbook.BookingsRepository(contextFactory)
            _lorvatorAccounts = New Repositories.Cashbook.LorvatorAccountsRepository(contextFactory)
            _moneyAccounts = New Repositories.Cashbook.MoneyAccountsRepository(contextFactory)
            _activities = New ActivitiesRepository(contextFactory)
            _plans = New Repositories.Plans.PlansRepository(contextFactory)
            _templates = New Repositories.Plans.TemplatesRepository(contextFactory)
            _workplaces = New WorkplacesRepository(contextFactory)
            ' _plans must be constructed before this line and before _planning, because both
            ' receive the same PlansRepository instance. Moving them above _plans would hand them
            ' Nothing. Sharing the instance means plans staged through FreePlans or Planning are
            ' saved and cleared with _plans.
            _freePlans = New Repositories.Plans.FreePlansRepository(contextFactory, _plans)
            ' Receives only the factory, not _plans, so it shares no repository instance with the
            ' plan repositories around it.
            _dayInfos = New Repositories.Plans.DayInfos.DayInfoRepository(contextFactory)
            ' Shares the _plans instance with _freePlans, so keep it after _plans is assigned.
            _planning = New Repositories.Plans.Planning.PlanningRepository(contextFactory, _plans)
            _useRequests = New Repositories.UseRequests.UseRequestsRepository(contextFactory)
            ' This context-backed mail repository is created unconditionally, unlike the three
            ' LiteDB-backed repositories below.
            _mails = New MailsRepository(contextFactory)
            ' The local mail store is optional. Without a local database factory, _localMails,
            ' _localMailServers and _assignments stay Nothing. LocalMails, Server and Assignments
            ' then return Nothing, and callers must check for it.
            If _localDbFactory IsNot Nothing Then
                ' Each local repository receives the LiteDB factory rather than an open database.
                ' SaveLocalChanges opens a database for each save and passes it in.
                _localMails = New LocalMailsRepository(localDbFactory)
                _localMailServers = New LocalMailServerRepository(localDbFactory)
                _assignments = New LocalEmploymentMailServerAssignmentsRepository(localDbFactory)
            End If
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Discards pending changes in every repository that tracks them, including the nested
        ''' units of work. SaveChanges calls this only after both stores have been written.
        ''' </summary>
        Public Sub ClearChanges() Implements ISolrotroUnitOfWork.ClearChanges
            ' ClearChanges is public, so a caller can drop all staged work without writing to
            ' either store. The calls are independent: if one throws, the repositories after it
            ' keep their pending changes.
            _feeds.ClearChanges()
            _feedStickers.ClearChanges()
            _readMarks.ClearChanges()
            _receivers.ClearChanges()
            _stickers.ClearChanges()
            _customerProjects.ClearChanges()
            _customerProjectMember.ClearChanges()
            _customerProjectTasks.ClearChanges()
            _notes.ClearChanges()
            _tasks.ClearChanges()
            _documents.ClearChanges()
            _pin.ClearChanges()
            _simpleList.ClearChanges()
            _settings.ClearChanges()
            _taskHistoryEntries.ClearChanges()
            _sprints.ClearChanges()
            _sprintParticipants.ClearChanges()
            _views.ClearChanges()
            _team.ClearChanges()
            _treeItems.ClearChanges()
            _treeLists.ClearChanges()
            _remindings.ClearChanges()
            ' These are the instances returned by Alternatives and AlternativeVotings.
            _alternatives.ClearChanges()
            _alternativeVotings.ClearChanges()
            _attachments.ClearChanges()
            _meetingsRepository.ClearChanges()
            _participants.ClearChanges()
            _polls.ClearChanges()
            _pollVotes.ClearChanges()
            _pollOptions.ClearChanges()
            _protocols.ClearChanges()
            _meetingTasks.ClearChanges()
            _tops.ClearChanges()
            _customerAddresses.ClearChanges()
            ' Nested units of work, like _serviceTrips and _rooms here, clear their own
            ' repositories inside their ClearChanges.
            _serviceTrips.ClearChanges()
            _rooms.ClearChanges()

            _taskMeetings.ClearChanges()
            _taskActions.ClearChanges()
            _reminders.ClearChanges()
            _taskTemplateActions.ClearChanges()
            _taskTemplates.ClearChanges()
            _taskTemplateVisibilities.ClearChanges()
            _versionInfo.ClearChanges()
            _documentEmployments.ClearChanges()
            _reservationBook.ClearChanges()
            _reservationRooms.ClearChanges()
            _editEmployee.ClearChanges()
            _editEmployeeAddresses.ClearChanges()
            _editEmployeeContacts.ClearChanges()
            _events.ClearChanges()
            _reservationSeatingPlans.ClearChanges()
            _roomConditions.ClearChanges()
            _roomReservations.ClearChanges()
            _seatingPlans.ClearChanges()
            _employmentRights.ClearChanges()
            _teamMembers.ClearChanges()
            _taskFolders.ClearChanges()
            _taskFolderMembers.ClearChanges()
            _visibilities.ClearChanges()
            ' _states, _typ, _category and _group are each shared by several interfaces, so one
            ' call each clears what every interface staged.
            _states.ClearChanges()
            _typ.ClearChanges()
            _category.ClearChanges()
            _group.ClearChanges()
            _basefolders.ClearChanges()
            _bookingAccounts.ClearChanges()
            _bookings.ClearChanges()
            _lorvatorAccounts.ClearChanges()
            _moneyAccounts.ClearChanges()
            ' There are no separate calls for _freePlans or _planning. Their plans live in this
            ' shared instance.
            _plans.ClearChanges()
            _dayInfos.ClearChanges()
            _useRequests.ClearChanges()
            ' The context-backed mail repository is cleared unconditionally, unlike the three
            ' LiteDB-backed repositories after it.
            _mails.ClearChanges()
            ' The null-conditional calls are required because the three local mail repositories
            ' exist only when a local database factory was given.
            _localMails?.ClearChanges()
            _localMailServers?.ClearChanges()
            _assignments?.ClearChanges()
        End Sub

        ''' <summary>
        ''' Saves both stores and then discards pending changes. Order: stage every repository into
        ''' one new context, commit it, write the local mail store, clear. An exception at any step
        ''' stops the remaining steps.
        ''' </summary>
        Public Sub SaveChanges() Implements ISolrotroUnitOfWork.SaveChanges
            ' A fresh context is created for every save and disposed at the end of the Using
            ' block. Nothing staged into it survives a failed save, but the repositories still
            ' hold their pending changes, because ClearChanges is only reached after both stores
            ' are written.
            Using context As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke()
                ' Opening the connection by hand makes Entity Framework keep it open until the
                ' context is disposed. Without this, it opens and closes a connection per
                ' operation. Every repository call in SaveChanges(context) therefore runs over one
                ' connection.
                context.Database.Connection.Open()
                ' Stages every repository into the context created above while the connection is
                ' open. For example, with one pending note and one pending task, both repositories
                ' are handed this one context, and both reach the database in the commit that
                ' follows.
                SaveChanges(context)
                ' This is the single commit point for the relational data. Entity Framework writes
                ' everything staged by the repositories above in one SaveChanges call, wrapped in
                ' its own transaction. If it throws, the local store is not written and nothing is
                ' cleared.
                context.SaveChanges()
            End Using
            ' The local store is written only after the relational commit has succeeded. If this
            ' call throws, the relational changes are already committed but ClearChanges is
            ' skipped, so every repository still holds its pending changes.
            SaveLocalChanges()
            ' Clearing must come last. Clearing earlier would drop pending changes that a failed
            ' save was meant to keep for a retry.
            ClearChanges()
        End Sub

        ''' <summary>
        ''' Does nothing when no local database factory was given. Otherwise it opens one
        ''' LiteDatabase, has the three local mail repositories write into it and disposes it
        ''' afterwards. It does not clear pending changes; SaveChanges does that after calling it.
        ''' </summary>
        Public Sub SaveLocalChanges()
            ' Example: for a unit built with localDbFactory set to Nothing, this test fails, no
            ' LiteDatabase is opened and the method returns at once, so SaveChanges goes straight
            ' on to ClearChanges.
            If _localDbFactory IsNot Nothing Then
                ' One database instance serves all three repositories for this save and is
                ' disposed when the Using block ends.
                Using database As LiteDatabase = _localDbFactory.Invoke()
                    ' The null checks guard against a missing local database factory, because
                    ' these fields are only assigned together with a non-null factory in the
                    ' constructor.
                    _localMails?.SaveChanges(database)
                    ' Runs after the local mails have been written to the same database. If the
                    ' call before it throws, this one and the assignments call are skipped, but
                    ' the Using block still disposes the database.
                    _localMailServers?.SaveChanges(database)
                    ' Calling SaveLocalChanges on its own writes the local store without clearing
                    ' anything. A later SaveChanges then hands the same pending local changes to
                    ' SaveChanges(database) again.
                    _assignments?.SaveChanges(database)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' This overload only stages changes into a context the caller supplies. It does not call
        ''' context.SaveChanges, does not touch the local mail store and does not clear pending
        ''' changes. That lets a caller combine this unit of work with other work in the same
        ''' context and decide when to commit.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)

            ' Each call only stages its pending changes into the shared context. Nothing reaches
            ' the database until the caller commits, so a failure in one repository leaves the
            ' context uncommitted.
            _feeds.SaveChanges(context)
            ' This overload does not open the connection. The parameterless SaveChanges opens it
            ' before calling here, and any other caller chooses for itself whether to do so.
            _feedStickers.SaveChanges(context)
            _readMarks.SaveChanges(context)
            _receivers.SaveChanges(context)
            _stickers.SaveChanges(context)
            _customerProjects.SaveChanges(context)
            _taskHistoryEntries.SaveChanges(context)
            _customerProjects.SaveChanges(context)
            _customerProjectMember.SaveChanges(context)
            _customerProjectTasks.SaveChanges(context)
            _sprints.SaveChanges(context)
            _sprintParticipants.SaveChanges(context)
            _notes.SaveChanges(context)
            _tasks.SaveChanges(context)
            ' _documents, _pin, _simpleList, _serviceTrips and _rooms are nested units of work.
            ' Each is passed the same context, so their own repositories stage into it too.
            _documents.SaveChanges(context)
            _pin.SaveChanges(context)
            _simpleList.SaveChanges(context)
            _settings.SaveChanges(context)
            _views.SaveChanges(context)
            _team.SaveChanges(context)
            _treeItems.SaveChanges(context)
            _treeLists.SaveChanges(context)
            _remindings.SaveChanges(context)
            ' These are the instances behind Alternatives and AlternativeVotings.
            _alternatives.SaveChanges(context)
            _alternativeVotings.SaveChanges(context)
            _attachments.SaveChanges(context)
            _meetingsRepository.SaveChanges(context)
            _participants.SaveChanges(context)
            _polls.SaveChanges(context)
            _pollVotes.SaveChanges(context)
            _pollOptions.SaveChanges(context)
            _protocols.SaveChanges(context)
            _meetingTasks.SaveChanges(context)
            _tops.SaveChanges(context)
            _customerAddresses.SaveChanges(context)
            _serviceTrips.SaveChanges(context)
            _rooms.SaveChanges(context)
            _taskMeetings.SaveChanges(context)
            _taskActions.SaveChanges(context)
            _reminders.SaveChanges(context)
            _taskTemplateActions.SaveChanges(context)
            _taskTemplates.SaveChanges(context)
            _taskTemplateVisibilities.SaveChanges(context)
            _versionInfo.SaveChanges(context)
            ' Among the three employments repositories, this employee portal instance is the one
            ' staged here.
            _documentEmployments.SaveChanges(context)
            _reservationBook.SaveChanges(context)
            _reservationRooms.SaveChanges(context)
            _editEmployee.SaveChanges(context)
            _editEmployeeAddresses.SaveChanges(context)
            _editEmployeeContacts.SaveChanges(context)
            _events.SaveChanges(context)
            _reservationSeatingPlans.SaveChanges(context)
            _roomConditions.SaveChanges(context)
            _roomReservations.SaveChanges(context)
            _seatingPlans.SaveChanges(context)
            _employmentRights.SaveChanges(context)
            _teamMembers.SaveChanges(context)
            _taskFolders.SaveChanges(context)
            _taskFolderMembers.SaveChanges(context)
            _visibilities.SaveChanges(context)
            ' _states, _typ, _category and _group are each shared by several interfaces, but each
            ' is staged exactly once, so nothing is staged twice for being reachable under several
            ' names.
            _states.SaveChanges(context)
            _typ.SaveChanges(context)
            _category.SaveChanges(context)
            _group.SaveChanges(context)
            _basefolders.SaveChanges(context)
            _bookingAccounts.SaveChanges(context)
            _bookings.SaveChanges(context)
            _lorvatorAccounts.SaveChanges(context)
            _moneyAccounts.SaveChanges(context)
            ' One call stages the plans held by _plans, including those staged through FreePlans
            ' or Planning, since both were built on this instance.
            _plans.SaveChanges(context)
            _dayInfos.SaveChanges(context)
            _useRequests.SaveChanges(context)
            ' The local mail repositories are left out here because they write to the LiteDB
            ' store, not this context. SaveLocalChanges handles them.
            _mails.SaveChanges(context)
        End Sub

#End Region

    End Class
End Namespace
