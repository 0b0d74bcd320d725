Imports Models.Feeds
Imports Models.Common
Imports Models.Repositories
Imports Repositories.Assignments
Imports Repositories.Common
Imports Repositories.CustomerManagement
Imports Repositories.MeetingManagement
Imports Repositories.TaskManagement
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment
Imports Models.TaskManagement
Imports TaskData = Models.Feeds.TaskData

Namespace Feeds
    ''' <summary>
    ''' Exposes the feed-area repositories, all built on one context factory. Only feeds, feed
    ''' stickers, notes, read marks and receivers have their pending changes written and cleared
    ''' here. Changes staged in any other repository are not saved by this unit.
    ''' </summary>
    Public Class FeedsUnitOfWork
        Inherits LateSavingBase
        Implements IFeedsUnitOfWork

        ''' <summary>
        ''' The eighteen repository fields are assigned once in the constructor and never replaced,
        ''' so each property below returns the same instance for the life of this unit, and anything
        ''' staged through a property accumulates in that one repository until it is saved or
        ''' cleared.
        ''' </summary>
        Private _businesses As BusinessesRepository
        Private _contexts As TaskContextsRepository
        Private _customerProjectParticipants As ProjectParticipantsRepository
        Private _customerProjects As CustomerProjectsRepository
        Private _customers As CustomersRepository
        Private _departments As DepartmentsRepository
        Private _employments As EmploymentsRepository
        Private _feeds As FeedsRepository
        Private _feedStickers As FeedStickersRepository
        Private _meetings As MeetingsRepository
        Private _meetingParticipants As ParticipantsRepository
        Private _notes As NotesRepository
        Private _readMarks As ReadMarksRepository
        Private _receivers As ReceiversRepository
        Private _states As StatesRepository
        Private _stickers As StickersRepository
        Private _tasks As TasksRepository
        Private _teams As TeamsRepository

        ''' <summary>
        ''' Kept so that SaveData can build a fresh context on each save; the constructor passes the
        ''' same factory to every repository.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Each property returns its field typed as an interface, so callers see only the members
        ''' that interface declares.
        ''' </summary>
        Public ReadOnly Property Businesses As IBusinessesRepository Implements IFeedsUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
        End Property

        Public ReadOnly Property Contexts As ITaskContextsRepository Implements IFeedsUnitOfWork.Contexts
        Get
            Return _contexts
        End Get
        End Property

        ''' <summary>
        ''' This is exposed through the full generic repository interface rather than a read-only
        ''' one, but its field is not among the repositories that SaveData and ClearChanges touch.
        ''' </summary>
        Public ReadOnly Property CustomerProjectParticipants As IGenericRepository(Of Models.CustomerManagement.CustomerProjectParticipant) Implements IFeedsUnitOfWork.CustomerProjectParticipants
        Get
            Return _customerProjectParticipants
        End Get
        End Property

        ''' <summary>
        ''' CustomerProjects, Customers, Meetings and Tasks are exposed through
        ''' IGenericReadOnlyRepository, which limits callers to the read members that interface
        ''' declares.
        ''' </summary>
        Public ReadOnly Property CustomerProjects As IGenericReadOnlyRepository(Of CustomerProject, Guid) Implements IFeedsUnitOfWork.CustomerProjects
        Get
            Return _customerProjects
        End Get
        End Property

        Public ReadOnly Property Customers As IGenericReadOnlyRepository(Of Customer, Guid) Implements IFeedsUnitOfWork.Customers
        Get
            Return _customers
        End Get
        End Property

        Public ReadOnly Property Departments As IDepartmentsRepository Implements IFeedsUnitOfWork.Departments
        Get
            Return _departments
        End Get
        End Property

        Public ReadOnly Property Employments As IEmploymentsRepository Implements IFeedsUnitOfWork.Employments
        Get
            Return _employments
        End Get
        End Property

        Public ReadOnly Property Feeds As IFeedsRepository Implements IFeedsUnitOfWork.Feeds
        Get
            Return _feeds
        End Get
        End Property

        Public ReadOnly Property FeedStickers As IFeedStickersRepository Implements IFeedsUnitOfWork.FeedStickers
        Get
            Return _feedStickers
        End Get
        End Property

        Public ReadOnly Property Meetings As IGenericReadOnlyRepository(Of Meeting, Guid) Implements IFeedsUnitOfWork.Meetings
        Get
            Return _meetings
        End Get
        End Property

        Public ReadOnly Property MeetingParticipants As Models.MeetingManagement.IParticipantsRepository Implements IFeedsUnitOfWork.MeetingParticipants
        Get
            Return _meetingParticipants
        End Get
        End Property

        Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements IFeedsUnitOfWork.Notes
        Get
            Return _notes
        End Get
        End Property

        Public ReadOnly Property ReadMarks As IReadMarksRepository Implements IFeedsUnitOfWork.ReadMarks
        Get
            Return _readMarks
        End Get
        End Property

        Public ReadOnly Property Receivers As IReceiversRepository Implements IFeedsUnitOfWork.Receivers
        Get
            Return _receivers
        End Get
        End Property

        Public ReadOnly Property States As IStatesRepository Implements IFeedsUnitOfWork.States
        Get
            Return _states
        End Get
        End Property

        Public ReadOnly Property Stickers As IStickersRepository Implements IFeedsUnitOfWork.Stickers
        Get
            Return _stickers
        End Get
        End Property

        ''' <summary>
        ''' TaskData here resolves through the import alias to Models.Feeds.TaskData, not to any
        ''' TaskData type in Models.TaskManagement, which is also imported.
        ''' </summary>
        Public ReadOnly Property Tasks As IGenericReadOnlyRepository(Of TaskData, Guid) Implements IFeedsUnitOfWork.Tasks
        Get
            Return _tasks
        End Get
        End Property

        Public ReadOnly Property Teams As ITeamsRepository Implements IFeedsUnitOfWork.Teams
        Get
            Return _teams
        End Get
        End Property


        ''' <summary>
        ''' The null check runs before any field is assigned, so a missing factory throws
        ''' ArgumentNullException and no instance is produced.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory
            ' Every repository gets the same factory and creates its own short-lived context for
            ' reads.
            _businesses = New BusinessesRepository(contextFactory)
            ' The order of construction is not relied on by the shown code; each repository
            ' receives only the factory and no other repository.
            _contexts = New TaskContextsRepository(contextFactory)
            _customerProjectParticipants = New ProjectParticipantsRepository(contextFactory)
            _customerProjects = New CustomerProjectsRepository(contextFactory)
            _customers = New CustomersRepository(contextFactory)
            _departments = New DepartmentsRepository(contextFactory)
            _employments = New EmploymentsRepository(contextFactory)
            _feeds = New FeedsRepository(contextFactory)
            _feedStickers = New FeedStickersRepository(contextFactory)
            _meetings = New MeetingsRepository(contextFactory)
            _meetingParticipants = New ParticipantsRepository(contextFactory)
            _notes = New NotesRepository(contextFactory)
            _readMarks = New ReadMarksRepository(contextFactory)
            _receivers = New ReceiversRepository(contextFactory)
            _states = New StatesRepository(contextFactory)
            _stickers = New StickersRepository(contextFactory)
            _tasks = New TasksRepository(contextFactory)
            _teams = New TeamsRepository(contextFactory)
        End Sub


        ''' <summary>
        ''' This must list the same repositories as SaveData. Otherwise pending changes would be
        ''' left behind after a save, or would survive a clear.
        ''' </summary>
        Public Sub ClearChanges() Implements IFeedsUnitOfWork.ClearChanges
            ' SaveData calls this after a successful write, and callers can also call it directly
            ' to drop staged work without saving it.
            _feeds.ClearChanges()
            _feedStickers.ClearChanges()
            _notes.ClearChanges()
            _readMarks.ClearChanges()
            _receivers.ClearChanges()
        End Sub

        ''' <summary>
        ''' Delegates to HandleSaveChanges in the LateSavingBase class; SaveData below is this
        ''' unit's override that performs the actual write.
        ''' </summary>
        Public Sub SaveChanges() Implements IFeedsUnitOfWork.SaveChanges
            HandleSaveChanges(False)
        End Sub

        ''' <summary>
        ''' A new context is created on every call, and the Using block disposes it even when a
        ''' staging step or the final write throws, so no context outlives a save attempt.
        ''' </summary>
        Public Overrides Sub SaveData()
            ' All five repositories stage their work on this one context, and a single
            ' context.SaveChanges writes it. Entity Framework runs that call in one transaction,
            ' so either every staged change is committed or none is.
            Using context As Entities = _contextFactory.Invoke
                ' Opened explicitly so the staging queries and the final write share one
                ' connection.
                context.Database.Connection.Open()

                ' Each repository's SaveChanges only stages its pending items onto the supplied
                ' context; nothing reaches the database until context.SaveChanges runs below. If
                ' any staging call throws, the later repositories are never staged and no write
                ' happens.
                _feeds.SaveChanges(context)
                _feedStickers.SaveChanges(context)
                _notes.SaveChanges(context)
                _readMarks.SaveChanges(context)
                _receivers.SaveChanges(context)
                ' This is the only database write in the method. If it throws, the context is
                ' disposed with its staged entries, while the repositories still hold their
                ' pending changes, so a later SaveChanges call stages them again on a new context.
                context.SaveChanges()

                ' This runs only after the write succeeds. If it throws, every repository keeps
                ' its pending changes.
                ClearChanges()
            End Using
        End Sub

    End Class
End Namespace
