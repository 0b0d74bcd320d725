' Declares the meeting unit of work. It inherits IRepository, the flat task unit of work and the
' protocols unit of work, and adds repositories for alternatives with their votings, polls with
' options and votes, participants, tops, notes, feeds and lookups such as businesses, departments
' and customers. Documents, ServiceTrips and Rooms are whole nested units of work rather than
' repositories.
Imports Models.Common
Imports Models.Assignment
Imports Models.Feeds
Imports Models.Notes
Imports Models.Documents
Imports Models.CustomerManagement
Imports Models.TaskManagement
Imports Models.Rooms
Imports Models.MeetingManagement
Imports Models.Employees
Imports Models.ServiceTrips

Namespace MeetingManagement

    Public Interface IMeetingsUnitOfWork
        Inherits IRepository
        Inherits TaskManagement.IFlatTaskUnitOfWork
        Inherits Common.IProtocolsUnitOfWork

        ReadOnly Property Alternatives() As IMeetingAlternativesRepository

        ReadOnly Property AlternativeVotings() As IAlternativeVotingsRepository

        ReadOnly Property Attachments() As Documents.IAttachmentsRepository

        ReadOnly Property Businesses() As IBusinessesRepository

        ReadOnly Property Categories() As ICategoriesRepository

        ReadOnly Property Companies() As ICompaniesRepository

        ReadOnly Property Departments() As IDepartmentsRepository

        ReadOnly Property Feeds() As IFeedsRepository

        ReadOnly Property Groups() As IGroupsRepository

        ReadOnly Property Meetings() As IMeetingsRepository

        ReadOnly Property Notes() As INotesRepository

        ReadOnly Property Participants() As IParticipantsRepository

        ReadOnly Property Polls() As IMeetingPollsRepository

        ReadOnly Property PollOptions() As IMeetingPollOptionsRepository

        ReadOnly Property PollVotes() As IMeetingPollVotesRepository

        ReadOnly Property Protocols() As Common.IProtocolsRepository

        ReadOnly Property States() As IStatesRepository

        ''' <summary>
        ''' Tasks here is IMeetingTasksRepository, which holds MeetingTask assignments.
        ''' IEventsUnitOfWork uses the same property name for the plain tasks repository.
        ''' </summary>
        ReadOnly Property Tasks() As IMeetingTasksRepository

        ReadOnly Property Tops() As ITopsRepository

        ReadOnly Property CustomerAddresses() As CustomerManagement.ICustomerAddressesRepository

        ReadOnly Property CustomerList() As CustomerManagement.ICustomerListRepository

        ReadOnly Property TaskFolders() As TaskManagement.ITaskFoldersRepository

        ReadOnly Property Reservations() As IMeetingReservationsRepository

        ''' <summary>
        ''' Qualified with Employees because Models.Feeds, also imported here, declares an
        ''' IEmploymentsRepository too, and the bare name would be ambiguous.
        ''' </summary>
        ReadOnly Property Employments() As Employees.IEmploymentsRepository

        ''' <summary>
        ''' List-side lookups that return ListMeeting items, offered next to the full Meetings
        ''' repository.
        ''' </summary>
        ReadOnly Property MeetingListRepository() As IMeetingListRepository

        ReadOnly Property Documents() As Documents.IDocumentsUnitOfWork

        ReadOnly Property ServiceTrips() As ServiceTrips.IServiceTripUnitOfWork

        ReadOnly Property Rooms() As Rooms.IRoomsUnitOfWork

    End Interface

End Namespace
