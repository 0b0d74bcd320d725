' Bundles the meeting module's repositories and nested units of work behind one object, so callers
' can stage changes through many of them and commit everything in one database write. The
' constructor builds every member from a single context factory and keeps that factory for saving.
' SaveChanges creates one context and has each listed repository queue its pending changes onto
' it, with rooms added last. It then commits once and resets the repositories' pending state
' through ClearChanges. The properties only return the stored instances, so changes staged through
' a property are the ones this object later saves.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.Documents
Imports Models.MeetingManagement
Imports Models.TaskManagement
Imports Models.TreeLists
Imports Utilities

Namespace MeetingManagement
	''' <summary>
	''' Some properties below also implement members of IFlatTaskUnitOfWork, IProtocolsUnitOfWork
	''' and ITreeListUnitOfWork, which Visual Basic allows only because those interfaces come in
	''' through IMeetingsUnitOfWork.
	''' </summary>
	Public Class MeetingUnitOfWork
		Implements IMeetingsUnitOfWork


#Region "Fields"

		Private _alternatives As MeetingAlternativesRepository
		Private _alternativeVotings As AlternativesVotingsRepository
		Private _attachments As Documents.AttachmentsRepository
		Private _businesses As Assignments.BusinessesRepository
		Private _categories As Common.CategoriesRepository
		Private _companies As Assignments.CompaniesRepository
		Private _departments As Assignments.DepartmentsRepository
		Private _feeds As Feeds.FeedsRepository
		Private _groups As Common.GroupsRepository
		Private _notes As Common.NotesRepository
		Private _participants As ParticipantsRepository
		Private _polls As MeetingPollsRepository
		Private _pollOptions As MeetingPollOptionsRepository
		Private _pollVotes As MeetingPollVotesRepository
		Private _protocols As Common.ProtocolsRepository
		Private _states As Common.StatesRepository
		''' <summary>
		''' MeetingTasksRepository buffers added and deleted meeting-task links in memory, and its
		''' SaveChanges(Entities) only queues them on the context it is given; nothing is written
		''' until that context saves.
		''' </summary>
		Private _tasks As MeetingTasksRepository
		Private _tops As TopsRepository
		Private _meetings As MeetingsRepository
		Private _customerAddresses As CustomerManagement.CustomerAddressesRepository
		Private _customerList As CustomerManagement.CustomerListDataAccess
		Private _projects As TaskManagement.FoldersRepository
		''' <summary>
		''' Held by its interface type and built as MeetingReservationsRepository; neither
		''' SaveChanges nor ClearChanges below calls it.
		''' </summary>
		Private _reservations As IMeetingReservationsRepository
		Private _listRepository As MeetingListRepository
		Private _documents As Documents.DocumentsUnitOfWork
		''' <summary>
		''' Employees.EmploymentsRepository, exposed through Employments; a different type from
		''' _treeEmployments, which is Feeds.EmploymentsRepository.
		''' </summary>
		Private _employments As Employees.EmploymentsRepository
		Private _taskRepository As TaskManagement.TasksRepository
		Private _types As Common.TypesRepository
		Private _simpleList As SimpleList.SimpleListUnitOfWork
		Private _serviceTrips As ServiceTrips.ServiceTripUnitOfWork
		Private _history As TaskManagement.HistoryEntriesRepository
		Private _meetingLinks As TaskManagement.MeetingLinksRepository
		Private _treeLists As TreeLists.TreeListRepository
		Private _treeItems As TreeLists.TreeListItemRepository
		Private _treeEmployments As Feeds.EmploymentsRepository
		Private _rooms As Rooms.RoomsUnitOfWork
		Private _versionInfo As TaskManagement.VersionInfoRepository
		Private _remindings As Remindings.RemindingsRepository
		Private _actions As TaskManagement.TaskActionsRepository

		''' <summary>
		''' Kept so SaveChanges can create the one context that all repositories share while saving;
		''' each repository received the same factory for its own reads.
		''' </summary>
		Private _contextFactory As Func(Of Entities)

#End Region

#Region "Properties"

		ReadOnly Property Alternatives As IMeetingAlternativesRepository Implements IMeetingsUnitOfWork.Alternatives
			Get
				Return _alternatives
			End Get
		End Property

		ReadOnly Property AlternativeVotings As IAlternativeVotingsRepository Implements IMeetingsUnitOfWork.AlternativeVotings
			Get
				Return _alternativeVotings
			End Get
		End Property

		ReadOnly Property Attachments As IAttachmentsRepository Implements IMeetingsUnitOfWork.Attachments
			Get
				Return _attachments
			End Get
		End Property
		''' <summary>
		''' One instance serves both interfaces, so changes staged through IFlatTaskUnitOfWork and
		''' through IMeetingsUnitOfWork land in the same repository.
		''' </summary>
		ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IMeetingsUnitOfWork.Businesses, IFlatTaskUnitOfWork.Businesses
			Get
				Return _businesses
			End Get
		End Property
		Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements IMeetingsUnitOfWork.Categories, IFlatTaskUnitOfWork.Categories
			Get
				Return _categories
			End Get
		End Property

		Public ReadOnly Property Companies As Models.Assignment.ICompaniesRepository Implements IMeetingsUnitOfWork.Companies
			Get
				Return _companies
			End Get
		End Property

		Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements IMeetingsUnitOfWork.Departments, IFlatTaskUnitOfWork.Departments
			Get
				Return _departments
			End Get
		End Property
		ReadOnly Property Feeds As Models.Feeds.IFeedsRepository Implements IMeetingsUnitOfWork.Feeds
			Get
				Return _feeds
			End Get
		End Property
		Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements IMeetingsUnitOfWork.Groups
			Get
				Return _groups
			End Get
		End Property
		ReadOnly Property Notes As Models.Notes.INotesRepository Implements IMeetingsUnitOfWork.Notes, IFlatTaskUnitOfWork.NotesRepository
			Get
				Return _notes
			End Get
		End Property

		ReadOnly Property Participants As IParticipantsRepository Implements IMeetingsUnitOfWork.Participants, Models.Common.IProtocolsUnitOfWork.Participants
			Get
				Return _participants
			End Get
		End Property

		ReadOnly Property Polls As IMeetingPollsRepository Implements IMeetingsUnitOfWork.Polls
			Get
				Return _polls
			End Get
		End Property

		ReadOnly Property PollOptions As IMeetingPollOptionsRepository Implements IMeetingsUnitOfWork.PollOptions
			Get
				Return _pollOptions
			End Get
		End Property

		ReadOnly Property PollVotes As IMeetingPollVotesRepository Implements IMeetingsUnitOfWork.PollVotes
			Get
				Return _pollVotes
			End Get
		End Property

		ReadOnly Property Protocols As Models.Common.IProtocolsRepository Implements IMeetingsUnitOfWork.Protocols, Models.Common.IProtocolsUnitOfWork.Protocols
			Get
				Return _protocols
			End Get
		End Property

		Public ReadOnly Property States As Models.Common.IStatesRepository Implements IMeetingsUnitOfWork.States, IFlatTaskUnitOfWork.States
			Get
				Return _states
			End Get
		End Property

		''' <summary>
		''' Add and Delete on this repository only change its in-memory sets; SaveChanges on this
		''' unit of work is what writes them.
		''' </summary>
		ReadOnly Property Tasks As IMeetingTasksRepository Implements IMeetingsUnitOfWork.Tasks
			Get
				Return _tasks
			End Get
		End Property

		ReadOnly Property Tops As ITopsRepository Implements IMeetingsUnitOfWork.Tops
			Get
				Return _tops
			End Get
		End Property

		ReadOnly Property Meetings As IMeetingsRepository Implements IMeetingsUnitOfWork.Meetings
			Get
				Return _meetings
			End Get
		End Property

		ReadOnly Property CustomerAddresses As ICustomerAddressesRepository Implements IMeetingsUnitOfWork.CustomerAddresses
			Get
				Return _customerAddresses
			End Get
		End Property

		ReadOnly Property CustomerList As ICustomerListRepository Implements IMeetingsUnitOfWork.CustomerList
			Get
				Return _customerList
			End Get
		End Property

		''' <summary>
		''' Returns the TaskManagement.FoldersRepository stored in _projects.
		''' </summary>
		ReadOnly Property TaskFolders As Models.TaskManagement.ITaskFoldersRepository Implements IMeetingsUnitOfWork.TaskFolders
			Get
				Return _projects
			End Get
		End Property

		ReadOnly Property Reservations As IMeetingReservationsRepository Implements IMeetingsUnitOfWork.Reservations
			Get
				Return _reservations
			End Get
		End Property

		ReadOnly Property MeetingListRepository As IMeetingListRepository Implements IMeetingsUnitOfWork.MeetingListRepository
			Get
				Return _listRepository
			End Get
		End Property

		Public ReadOnly Property Documents As IDocumentsUnitOfWork Implements IMeetingsUnitOfWork.Documents, IFlatTaskUnitOfWork.DocumentsRepository
			Get
				Return _documents
			End Get
		End Property

		ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements IMeetingsUnitOfWork.Employments, Models.Common.IProtocolsUnitOfWork.Employment
			Get
				Return _employments
			End Get
		End Property

		ReadOnly Property TaskRepository As Models.TaskManagement.ITasksRepository Implements IMeetingsUnitOfWork.TaskRepository
			Get
				Return _taskRepository
			End Get
		End Property

		ReadOnly Property Types As Models.Common.ITypesRepository Implements IMeetingsUnitOfWork.Types
			Get
				Return _types
			End Get
		End Property

		ReadOnly Property SimpleList As Models.SimpleList.ISimpleListUnitOfWork Implements IMeetingsUnitOfWork.SimpleList
			Get
				Return _simpleList
			End Get
		End Property

		ReadOnly Property ServiceTrips As Models.ServiceTrips.IServiceTripUnitOfWork Implements IMeetingsUnitOfWork.ServiceTrips
			Get
				Return _serviceTrips
			End Get
		End Property

		Public ReadOnly Property History As ITaskHistoryEntriesRepository Implements IMeetingsUnitOfWork.History
			Get
				Return _history
			End Get
		End Property

		''' <summary>
		''' Private so it is reachable only through IFlatTaskUnitOfWork, where Meetings means the
		''' meeting-link repository; the public Meetings property returns _meetings instead, so the
		''' object a caller gets depends on the interface it uses.
		''' </summary>
		Private ReadOnly Property IFlatTaskUnitOfWork_Meetings As ITaskMeetingsRepository Implements IFlatTaskUnitOfWork.Meetings
			Get
				Return _meetingLinks
			End Get
		End Property

		Public ReadOnly Property Lists As ITreeListRepository Implements IMeetingsUnitOfWork.Lists
			Get
				Return _treeLists
			End Get
		End Property

		Public ReadOnly Property Items As ITreeListItemRepository Implements IMeetingsUnitOfWork.Items
			Get
				Return _treeItems
			End Get
		End Property

		''' <summary>
		''' Reachable only through ITreeListUnitOfWork, where Employments maps to
		''' Feeds.EmploymentsRepository; the public Employments property maps to
		''' Employees.EmploymentsRepository.
		''' </summary>
		Private ReadOnly Property IMeetingsUnitOfWork_Employments As Models.Feeds.IEmploymentsRepository Implements ITreeListUnitOfWork.Employments
			Get
				Return _treeEmployments
			End Get
		End Property

		ReadOnly Property Rooms As Models.Rooms.IRoomsUnitOfWork Implements IMeetingsUnitOfWork.Rooms
			Get
				Return _rooms
			End Get
		End Property
		ReadOnly Property VersionInfo As Models.TaskManagement.IVersionInfoRepository Implements IMeetingsUnitOfWork.VersionInfo
			Get
				Return _versionInfo
			End Get
		End Property

		ReadOnly Property Remindings As Models.Remindings.IRemindingsRepository Implements IMeetingsUnitOfWork.Remindings
			Get
				Return _remindings
			End Get
		End Property

		ReadOnly Property Actions As Models.TaskManagement.ITaskActionsRepository Implements IMeetingsUnitOfWork.Actions
			Get
				Return _actions
			End Get
		End Property
#End Region

#Region "Constructors"

		Public Sub New(contextFactory As Func(Of Entities))

			' Checked before any repository is built, so the exception names this constructor's
			' parameter.
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If
			Me._contextFactory = contextFactory

			' No repository receives another repository, so the order of these lines carries no
			' dependency; only the shared factory links them.
			_alternatives = New MeetingAlternativesRepository(contextFactory)
			_alternativeVotings = New AlternativesVotingsRepository(contextFactory)
			_attachments = New Documents.AttachmentsRepository(contextFactory)
			_businesses = New Assignments.BusinessesRepository(contextFactory)
			_categories = New Common.CategoriesRepository(contextFactory)
			_companies = New Assignments.CompaniesRepository(contextFactory)
			_departments = New Assignments.DepartmentsRepository(contextFactory)
			_feeds = New Feeds.FeedsRepository(contextFactory)
			_groups = New Common.GroupsRepository(contextFactory)
			_notes = New Common.NotesRepository(contextFactory)
			_meetings = New MeetingsRepository(contextFactory)
			_participants = New ParticipantsRepository(contextFactory)
			_pollOptions = New MeetingPollOptionsRepository(contextFactory)
			_polls = New MeetingPollsRepository(contextFactory)
			_pollVotes = New MeetingPollVotesRepository(contextFactory)
			_protocols = New Common.ProtocolsRepository(contextFactory)
			_states = New Common.StatesRepository(contextFactory)
			_tasks = New MeetingTasksRepository(contextFactory)
			_tops = New TopsRepository(contextFactory)
			_customerAddresses = New CustomerManagement.CustomerAddressesRepository(contextFactory)
			_customerList = New CustomerManagement.CustomerListDataAccess(contextFactory)
			_projects = New TaskManagement.FoldersRepository(contextFactory)
			_reservations = New MeetingReservationsRepository(contextFactory)
			_listRepository = New MeetingListRepository(contextFactory)
			_documents = New Documents.DocumentsUnitOfWork(contextFactory)
			_employments = New Employees.EmploymentsRepository(contextFactory)
			_taskRepository = New TaskManagement.TasksRepository(contextFactory)
			_types = New Common.TypesRepository(contextFactory)
			_simpleList = New SimpleList.SimpleListUnitOfWork(contextFactory)
			_serviceTrips = New ServiceTrips.ServiceTripUnitOfWork(contextFactory)
			_history = New TaskManagement.HistoryEntriesRepository(contextFactory)
			_meetingLinks = New TaskManagement.MeetingLinksRepository(contextFactory)
			_treeEmployments = New Feeds.EmploymentsRepository(contextFactory)
			_treeItems = New TreeLists.TreeListItemRepository(contextFactory)
			_treeLists = New TreeLists.TreeListRepository(contextFactory)
			_rooms = New Rooms.RoomsUnitOfWork(contextFactory)
			_versionInfo = New TaskManagement.VersionInfoRepository(contextFactory)
			_remindings = New Remindings.RemindingsRepository(contextFactory)
			_actions = New TaskManagement.TaskActionsRepository(contextFactory)
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Schreibt alle Änderungen in die Datenbank.
		''' </summary>
		Public Sub SaveChanges() Implements IMeetingsUnitOfWork.SaveChanges
			' Using disposes the context even when a save throws; in that case ClearChanges is
			' skipped and every repository keeps its pending changes, so a later call stages them
			' again.
			Using context As Entities = _contextFactory.Invoke
				' Entity Framework leaves a manually opened connection open until the context is
				' disposed. The queries run while staging, such as the lookup behind
				' MeetingTasksRepository's RemoveRange, therefore share one connection with the
				' final write.
				context.Database.Connection.Open()
				' Only queues changes on this context; nothing reaches the database before the
				' context saves further down.
				SaveChanges(context)
				' Rooms stages into the same context, so its writes are saved with the rest on the
				' next line.
				_rooms.SaveChanges(context)
				' A single DbContext.SaveChanges writes what every repository queued, and Entity
				' Framework wraps it in one transaction, so the changes are committed together or
				' not at all.
				context.SaveChanges()
				' Runs only after a successful commit. Without it, repositories would queue the
				' same changes again on the next save; for MeetingTasksRepository, for example, it
				' would add the already inserted links a second time.
				ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Schreibt Änderungen aller Repositories in die Datenbank. Keine Validierung.
		''' </summary>
		''' <param name="context">Kontext</param>
		Private Sub SaveChanges(context As Entities)
			' Only the repositories called here queue changes. Rooms is handled by the public
			' SaveChanges, and fields such as categories, companies, departments, groups, states,
			' customer data, employments and history are not called.
			_alternatives.SaveChanges(context)
			_alternativeVotings.SaveChanges(context)
			_attachments.SaveChanges(context)
			_feeds.SaveChanges(context)
			_meetings.SaveChanges(context)
			_notes.SaveChanges(context)
			_participants.SaveChanges(context)
			_pollOptions.SaveChanges(context)
			_polls.SaveChanges(context)
			_pollVotes.SaveChanges(context)
			_protocols.SaveChanges(context)
			' An assignment added and then deleted before saving was only dropped from the new
			' set, so it queues nothing here. Deleting a stored one queues a remove of every row
			' with that assignment id.
			_tasks.SaveChanges(context)
			_tops.SaveChanges(context)
			_taskRepository.SaveChanges(context)
			_types.SaveChanges(context)
			' SimpleList and ServiceTrips are nested units of work that take the same context
			' here, so their changes join this commit and are not saved separately.
			_simpleList.SaveChanges(context)
			_serviceTrips.SaveChanges(context)
			_meetingLinks.SaveChanges(context)
			_treeLists.SaveChanges(context)
			_treeItems.SaveChanges(context)
			_versionInfo.SaveChanges(context)
			_remindings.SaveChanges(context)
			' Last of the staging calls. Because everything commits in one SaveChanges afterwards,
			' the order of these calls only matters if a repository's staging code reads what an
			' earlier one queued.
			_actions.SaveChanges(context)
		End Sub

		''' <summary>
		''' Resets the same repositories the save path stages, plus rooms. Keep this list in step
		''' with the save path: a repository that is saved but not cleared keeps its buffered
		''' changes, and the next save writes them again. Calling it without saving discards
		''' everything staged so far.
		''' </summary>
		Public Sub ClearChanges() Implements IMeetingsUnitOfWork.ClearChanges
			_alternatives.ClearChanges()
			_alternativeVotings.ClearChanges()
			_attachments.ClearChanges()
			_feeds.ClearChanges()
			_meetings.ClearChanges()
			_notes.ClearChanges()
			_participants.ClearChanges()
			_pollOptions.ClearChanges()
			_polls.ClearChanges()
			_pollVotes.ClearChanges()
			_protocols.ClearChanges()
			_tasks.ClearChanges()
			_tops.ClearChanges()
			_taskRepository.ClearChanges()
			_types.ClearChanges()
			_simpleList.ClearChanges()
			_serviceTrips.ClearChanges()
			_meetingLinks.ClearChanges()
			_treeLists.ClearChanges()
			_treeItems.ClearChanges()
			' Rooms is not staged by the private SaveChanges, but the public SaveChanges saves it
			' separately, so it is cleared together with the rest.
			_rooms.ClearChanges()
			_versionInfo.ClearChanges()
			_remindings.ClearChanges()
			_actions.ClearChanges()
		End Sub

#End Region

	End Class
End Namespace
