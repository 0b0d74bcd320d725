Imports Models.Assignment
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.MeetingManagement
Imports Models.Notes
Imports Models.Repositories
Imports Models.TaskManagement

Namespace Feeds
    ''' <summary>
    ''' Der Unit of Work für Feed's.
    ''' </summary>
    Public Interface IFeedsUnitOfWork
        Inherits ILateSavingRepository

        ''' <summary>
        ''' Die Repository-Schnittstelle zu den Businesses.
        ''' </summary>
        ReadOnly Property Businesses() As IBusinessesRepository

        ''' <summary>
        ''' The repository for contexts.
        ''' </summary>
        ReadOnly Property Contexts() As ITaskContextsRepository

        ''' <summary>
        ''' The CustomerProjectParticipantRepository repository
        ''' </summary>
        ReadOnly Property CustomerProjectParticipants() As IGenericRepository(Of CustomerProjectParticipant)
        ''' <summary>
        ''' The CustomerProjectsRepository repository
        ''' </summary>
        ReadOnly Property CustomerProjects() As IGenericReadOnlyRepository(Of CustomerProject, Guid)
        ''' <summary>
        ''' The Customers repository
        ''' </summary>
        ReadOnly Property Customers() As IGenericReadOnlyRepository(Of Customer, Guid)
        ''' <summary>
        ''' Die Repository-Schnittstelle zu den Departments.
        ''' </summary>
        ReadOnly Property Departments() As IDepartmentsRepository

        ''' <summary>
        ''' The employment repository to get employment informations.
        ''' </summary>
        ReadOnly Property Employments() As IEmploymentsRepository

        ''' <summary>
        ''' The feed repository to get or save specialized feed informations.
        ''' </summary>
        ReadOnly Property Feeds() As IFeedsRepository

        ''' <summary>
        ''' The stickers repository related to feed's.
        ''' </summary>
        ReadOnly Property FeedStickers() As IFeedStickersRepository

        ''' <summary>
        ''' The meeting  repository.
        ''' </summary>
        ReadOnly Property Meetings() As IGenericReadOnlyRepository(Of Meeting, Guid)

        ''' <summary>
        ''' The participant's repository to set the member of a meeting.
        ''' </summary>
        ReadOnly Property MeetingParticipants() As IParticipantsRepository

        ''' <summary>
        '''Die Notes-Repository-Schnittstelle.
        ''' </summary>
        ReadOnly Property Notes() As INotesRepository

        ''' <summary>
        ''' The readmark's repository related to feed's.
        ''' </summary>
        ReadOnly Property ReadMarks() As IReadMarksRepository

        ''' <summary>
        ''' Die Repository zur Abfrage der Empfänger eines Feeds.
        ''' </summary>
        ReadOnly Property Receivers() As IReceiversRepository
        ''' <summary>
        ''' The state repository.
        ''' </summary>
        ReadOnly Property States() As IStatesRepository

        ''' <summary>
        ''' The stickers repository related to feed's.
        ''' </summary>
        ReadOnly Property Stickers() As IStickersRepository

        ''' <summary>
        ''' Die Repository zur Abfrage der Aufgaben, zu denen ein Feed verknüpft ist.
        ''' </summary>
        ReadOnly Property Tasks() As IGenericReadOnlyRepository(Of TaskData, Guid)

        ''' <summary>
        ''' The TeamsRepository
        ''' </summary>
        ReadOnly Property Teams() As ITeamsRepository

        ''' <summary>
        ''' Verwirft alle Änderungen.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen.
        ''' </summary>
        Sub SaveChanges()

    End Interface
End Namespace
