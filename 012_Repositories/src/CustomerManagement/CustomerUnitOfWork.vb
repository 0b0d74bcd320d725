' Bundles the customer-management data repositories behind one object, so callers can stage
' changes across many tables and commit them together. The constructor hands one shared context
' factory to every repository, and read-only properties expose those repositories through their
' interfaces. SaveChanges creates a single context and lets the participating repositories push
' their pending work into it. It then commits once and clears the repositories' pending state
' through ClearChanges. A separate lookup turns a five-character postcode into a place name by
' searching several address-bearing tables. Both methods dispose the context they obtain, so the
' factory has to hand out a usable, undisposed context on every call.
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports ViewModels.CustomerManagement.DataAccess

Namespace CustomerManagement
    ''' <summary>
    ''' Owns one instance of each repository for its whole lifetime, so work staged through a
    ''' property stays in that instance until SaveChanges or ClearChanges runs.
    ''' </summary>
    Public Class CustomerUnitOfWork
        Implements ICustomerUnitOfWork

        ''' <summary>
        ''' The repository fields are assigned once in the constructor and never replaced, so every
        ''' read of a property returns the same instance and the same pending state.
        ''' </summary>
        Private _actions As CustomerActionsRepository
        Private _addresses As CustomerAddressesRepository
        ''' <summary>
        ''' Fields from other namespaces, such as Assignments, Common, Events or TaskManagement, are
        ''' built from the same factory as the customer repositories. Only some of them take part in
        ''' saving, as listed in SaveChanges.
        ''' </summary>
        Private _businesses As Assignments.BusinessesRepository
        Private _categories As Common.CategoriesRepository
        Private _communications As CommunicationsRepository
        Private _companies As CustomerCompaniesRepository
        Private _contacts As ContactsRepository
        Private _contactWays As CustomerContactWaysRepository
        Private _contractArticles As ContractArticlesRepository
        Private _contractItems As ContractItemsRepository
        Private _contracts As ContractsRepository
        Private _customers As CustomersRepository
        Private _deliveries As DeliveriesRepository
        Private _departments As Assignments.DepartmentsRepository
        Private _events As Events.EventsRepository
        Private _lorvatorAccounts As Cashbook.LorvatorAccountsRepository
        Private _groups As Common.GroupsRepository
        Private _licenseEntries As LicenseEntriesRepository
        Private _licenseKeys As LicenseKeysRepository
        Private _meetings As MeetingManagement.MeetingListRepository
        Private _moneyAccounts As Assignments.MoneyAccountsRepository
        Private _notes As Common.NotesRepository
        Private _participations As ParticipationsRepository
        Private _partners As CustomerPartnersRepository
        Private _processes As ProcessesRepository
        Private _projectParticipants As ProjectParticipantsRepository
        Private _projectPartners As ProjectPartnersRepository
        Private _projects As CustomerProjectsRepository
        ''' <summary>
        ''' This field is held by its interface type, unlike its neighbours, while the constructor
        ''' fills it with the concrete Rooms.RoomReservationsRepository.
        ''' </summary>
        Private _roomReservations As Models.Rooms.IRoomReservationsRepository
        Private _sqlServers As SqlServersRepository
        Private _states As Common.StatesRepository
        Private _syncMasters As SyncMastersRepository
        Private _systemAccesses As SystemAccessesRepository
        Private _systemFolders As SystemFoldersRepository
        Private _systemPrograms As SystemProgramsRepository
        Private _systems As SystemsRepository
        Private _syncClients As SyncClientsRepository
        Private _systemUsers As SystemUsersRepository
        Private _tasks As TaskManagement.TasksRepository
        Private _types As Common.TypesRepository
        Private _visibilities As CustomerVisibilitiesRepository
        ''' <summary>
        ''' The list data-access object is created from the same factory as the repositories, but it
        ''' is not a repository class.
        ''' </summary>
        Private _listCustomers As CustomerListDataAccess

        ''' <summary>
        ''' The factory is kept after construction because SaveChanges and GetCityFromPostCode each
        ''' ask it for a new context and dispose that context when they finish.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Each property only returns its field. The constructor assigns every field before
        ''' returning, so no property yields Nothing on a successfully constructed instance.
        ''' </summary>
        Public ReadOnly Property Actions As Models.CustomerManagement.ICustomerActionsRepository Implements ICustomerUnitOfWork.Actions
            Get
                Return _actions
            End Get
        End Property

        Public ReadOnly Property Addresses As Models.CustomerManagement.ICustomerAddressesRepository Implements ICustomerUnitOfWork.Addresses
            Get
                Return _addresses
            End Get
        End Property

        Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements ICustomerUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property

        Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements ICustomerUnitOfWork.Categories
            Get
                Return _categories
            End Get
        End Property

        Public ReadOnly Property Communications As Models.CustomerManagement.ICommunicationsRepository Implements ICustomerUnitOfWork.Communications
            Get
                Return _communications
            End Get
        End Property

        Public ReadOnly Property Companies As Models.CustomerManagement.ICustomerCompaniesRepository Implements ICustomerUnitOfWork.Companies
            Get
                Return _companies
            End Get
        End Property

        Public ReadOnly Property Contacts As Models.CustomerManagement.IContactsRepository Implements ICustomerUnitOfWork.Contacts
            Get
                Return _contacts
            End Get
        End Property

        Public ReadOnly Property ContactWays As Models.CustomerManagement.IContactWaysRepository Implements ICustomerUnitOfWork.ContactWays
            Get
                Return _contactWays
            End Get
        End Property

        Public ReadOnly Property ContractArticles As Models.CustomerManagement.IContractArticlesRepository Implements ICustomerUnitOfWork.ContractArticles
            Get
                Return _contractArticles
            End Get
        End Property

        Public ReadOnly Property ContractItems As Models.CustomerManagement.IContractItemsRepository Implements ICustomerUnitOfWork.ContractItems
            Get
                Return _contractItems
            End Get
        End Property

        Public ReadOnly Property Contracts As Models.CustomerManagement.IContractsRepository Implements ICustomerUnitOfWork.Contracts
            Get
                Return _contracts
            End Get
        End Property

        Public ReadOnly Property Customers As Models.CustomerManagement.ICustomersRepository Implements ICustomerUnitOfWork.Customers
            Get
                Return _customers
            End Get
        End Property

        ''' <summary>
        ''' Deliveries, ProjectParticipants and ProjectPartners are exposed through the generic
        ''' repository interface of their item type rather than a dedicated interface.
        ''' </summary>
        Public ReadOnly Property Deliveries As Models.Repositories.IGenericRepository(Of Models.CustomerManagement.DeliveryInfo) Implements ICustomerUnitOfWork.Deliveries
            Get
                Return _deliveries
            End Get
        End Property

        Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements ICustomerUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        Public ReadOnly Property Events As Models.Events.IEventsRepository Implements ICustomerUnitOfWork.Events
            Get
                Return _events
            End Get
        End Property

        Public ReadOnly Property LorvatorAccounts As Models.Cashbook.ILorvatorAccountsRepository Implements ICustomerUnitOfWork.LorvatorAccounts
            Get
                Return _lorvatorAccounts
            End Get
        End Property

        Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements ICustomerUnitOfWork.Groups
            Get
                Return _groups
            End Get
        End Property

        Public ReadOnly Property LicenseEntries As Models.CustomerManagement.ILicenseEntriesRepository Implements ICustomerUnitOfWork.LicenseEntries
            Get
                Return _licenseEntries
            End Get
        End Property

        Public ReadOnly Property LicenseKeys As Models.CustomerManagement.ILicenseKeysRepository Implements ICustomerUnitOfWork.LicenseKeys
            Get
                Return _licenseKeys
            End Get
        End Property

        Public ReadOnly Property Meetings As Models.MeetingManagement.IMeetingListRepository Implements ICustomerUnitOfWork.Meetings
            Get
                Return _meetings
            End Get
        End Property

        Public ReadOnly Property MoneyAccounts As Models.Assignment.IMoneyAccountsRepository Implements ICustomerUnitOfWork.MoneyAccounts
            Get
                Return _moneyAccounts
            End Get
        End Property

        ''' <summary>
        ''' The property's interface comes from Models.Notes, while the backing field is the
        ''' Common.NotesRepository.
        ''' </summary>
        Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements ICustomerUnitOfWork.Notes
            Get
                Return _notes
            End Get
        End Property

        Public ReadOnly Property Participations As Models.CustomerManagement.IParticipationsRepository Implements ICustomerUnitOfWork.Participations
            Get
                Return _participations
            End Get
        End Property

        Public ReadOnly Property Partners As Models.CustomerManagement.ICustomerPartnersRepository Implements ICustomerUnitOfWork.Partners
            Get
                Return _partners
            End Get
        End Property

        Public ReadOnly Property Processes As Models.CustomerManagement.IProcessesRepository Implements ICustomerUnitOfWork.Processes
            Get
                Return _processes
            End Get
        End Property

        Public ReadOnly Property ProjectParticipants As Models.Repositories.IGenericRepository(Of Models.CustomerManagement.CustomerProjectParticipant) Implements ICustomerUnitOfWork.ProjectParticipants
            Get
                Return _projectParticipants
            End Get
        End Property

        Public ReadOnly Property ProjectPartners As Models.Repositories.IGenericRepository(Of Models.CustomerManagement.CustomerProjectPartner) Implements ICustomerUnitOfWork.ProjectPartners
            Get
                Return _projectPartners
            End Get
        End Property

        Public ReadOnly Property Projects As Models.CustomerManagement.ICustomerProjectRepository Implements ICustomerUnitOfWork.Projects
            Get
                Return _projects
            End Get
        End Property

        Public ReadOnly Property RoomReservations As Models.Rooms.IRoomReservationsRepository Implements ICustomerUnitOfWork.RoomReservations
            Get
                Return _roomReservations
            End Get
        End Property

        Public ReadOnly Property SqlServers As Models.CustomerManagement.ISqlServersRepository Implements ICustomerUnitOfWork.SqlServers
            Get
                Return _sqlServers
            End Get
        End Property

        Public ReadOnly Property States As Models.Common.IStatesRepository Implements ICustomerUnitOfWork.States
            Get
                Return _states
            End Get
        End Property

        Public ReadOnly Property SyncMasters As Models.CustomerManagement.ISyncMastersRepository Implements ICustomerUnitOfWork.SyncMasters
            Get
                Return _syncMasters
            End Get
        End Property

        Public ReadOnly Property SystemAccesses As Models.CustomerManagement.ISystemAccessesRepository Implements ICustomerUnitOfWork.SystemAccesses
            Get
                Return _systemAccesses
            End Get
        End Property

        Public ReadOnly Property SystemFolders As Models.CustomerManagement.ISystemFoldersRepository Implements ICustomerUnitOfWork.SystemFolders
            Get
                Return _systemFolders
            End Get
        End Property

        Public ReadOnly Property SystemPrograms As Models.CustomerManagement.ISystemProgramsRepository Implements ICustomerUnitOfWork.SystemPrograms
            Get
                Return _systemPrograms
            End Get
        End Property

        Public ReadOnly Property Systems As Models.CustomerManagement.ISystemsRepository Implements ICustomerUnitOfWork.Systems
            Get
                Return _systems
            End Get
        End Property

        ''' <summary>
        ''' The property is named SystemSyncClients, but its backing field is _syncClients.
        ''' </summary>
        Public ReadOnly Property SystemSyncClients As Models.CustomerManagement.ISyncClientsRepository Implements ICustomerUnitOfWork.SystemSyncClients
            Get
                Return _syncClients
            End Get
        End Property

        Public ReadOnly Property SystemUsers As Models.CustomerManagement.ISystemUsersRepository Implements ICustomerUnitOfWork.SystemUsers
            Get
                Return _systemUsers
            End Get
        End Property

        Public ReadOnly Property Tasks As Models.TaskManagement.ITasksRepository Implements ICustomerUnitOfWork.Tasks
            Get
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property Types As Models.Common.ITypesRepository Implements ICustomerUnitOfWork.Types
            Get
                Return _types
            End Get
        End Property

        Public ReadOnly Property Visibilities As Models.CustomerManagement.ICustomerVisibilitiesRepository Implements ICustomerUnitOfWork.Visibilities
            Get
                Return _visibilities
            End Get
        End Property

        ''' <summary>
        ''' This member is backed by the list data-access object. Neither SaveChanges nor
        ''' ClearChanges touches it, so it only serves reads through this class.
        ''' </summary>
        Public ReadOnly Property ListCustomers As Models.CustomerManagement.ICustomerListRepository Implements ICustomerUnitOfWork.ListCustomers
            Get
                Return _listCustomers
            End Get
        End Property

        ''' <summary>
        ''' Fails fast on a missing factory, so the error surfaces at construction rather than on
        ''' the first save or lookup.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                ' The exception carries the parameter name, so the caller can see which argument
                ' was missing.
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory

            ' Every repository receives the identical delegate rather than a context. None of them
            ' is passed another repository, so the order of creation does not matter.
            _actions = New CustomerActionsRepository(contextFactory)
            _addresses = New CustomerAddressesRepository(contextFactory)
            _businesses = New Assignments.BusinessesRepository(contextFactory)
            _categories = New Common.CategoriesRepository(contextFactory)
            _communications = New CommunicationsRepository(contextFactory)
            _companies = New CustomerCompaniesRepository(contextFactory)
            _contacts = New ContactsRepository(contextFactory)
            _contactWays = New CustomerContactWaysRepository(contextFactory)
            _contractArticles = New ContractArticlesRepository(contextFactory)
            _contractItems = New ContractItemsRepository(contextFactory)
            _contracts = New ContractsRepository(contextFactory)
            _customers = New CustomersRepository(contextFactory)
            _deliveries = New DeliveriesRepository(contextFactory)
            _departments = New Assignments.DepartmentsRepository(contextFactory)
            _events = New Events.EventsRepository(contextFactory)
            _lorvatorAccounts = New Cashbook.LorvatorAccountsRepository(contextFactory)
            _groups = New Common.GroupsRepository(contextFactory)
            _licenseEntries = New LicenseEntriesRepository(contextFactory)
            _licenseKeys = New LicenseKeysRepository(contextFactory)
            _listCustomers = New CustomerListDataAccess(contextFactory)
            _meetings = New MeetingManagement.MeetingListRepository(contextFactory)
            _moneyAccounts = New Assignments.MoneyAccountsRepository(contextFactory)
            _notes = New Common.NotesRepository(contextFactory)
            _participations = New ParticipationsRepository(contextFactory)
            _partners = New CustomerPartnersRepository(contextFactory)
            _processes = New ProcessesRepository(contextFactory)
            _projectParticipants = New ProjectParticipantsRepository(contextFactory)
            _projectPartners = New ProjectPartnersRepository(contextFactory)
            _projects = New CustomerProjectsRepository(contextFactory)
            _roomReservations = New Rooms.RoomReservationsRepository(contextFactory)
            _sqlServers = New SqlServersRepository(contextFactory)
            _states = New Common.StatesRepository(contextFactory)
            _syncClients = New SyncClientsRepository(contextFactory)
            _syncMasters = New SyncMastersRepository(contextFactory)
            _systemAccesses = New SystemAccessesRepository(contextFactory)
            _systemFolders = New SystemFoldersRepository(contextFactory)
            _systemPrograms = New SystemProgramsRepository(contextFactory)
            _systems = New SystemsRepository(contextFactory)
            _systemUsers = New SystemUsersRepository(contextFactory)
            _tasks = New TaskManagement.TasksRepository(contextFactory)
            _types = New Common.TypesRepository(contextFactory)
            _visibilities = New CustomerVisibilitiesRepository(contextFactory)
        End Sub

        ''' <summary>
        ''' Commits the staged work of the participating repositories through one context and one
        ''' final commit call, then resets those repositories.
        ''' </summary>
        Public Sub SaveChanges() Implements ICustomerUnitOfWork.SaveChanges
            ' One context serves the whole save. The Using block disposes it even when a
            ' repository call or the commit throws.
            Using context = _contextFactory.Invoke
                ' Under Entity Framework, a connection opened by the caller stays open until the
                ' context is disposed. All repository calls and the final commit therefore share
                ' one connection instead of reopening it per operation.
                context.Database.Connection.Open()

                ' Each listed repository gets the shared context, so its pending work lands in
                ' that one context. The business, department, event, meeting, money-account,
                ' process, room-reservation, state, task and type repositories and the customer
                ' list do not receive it here. A repository that must be committed with the rest
                ' needs a line here and a matching line in ClearChanges.
                _actions.SaveChanges(context)
                _addresses.SaveChanges(context)
                _categories.SaveChanges(context)
                _communications.SaveChanges(context)
                _companies.SaveChanges(context)
                _contacts.SaveChanges(context)
                _contactWays.SaveChanges(context)
                _contractArticles.SaveChanges(context)
                ' Contracts are handed the context before contract items here, while ClearChanges
                ' resets them in the opposite order. Only the hand-off order can matter here,
                ' since the database write happens later at context.SaveChanges.
                _contracts.SaveChanges(context)
                _contractItems.SaveChanges(context)
                _customers.SaveChanges(context)
                _deliveries.SaveChanges(context)
                _lorvatorAccounts.SaveChanges(context)
                _groups.SaveChanges(context)
                _licenseEntries.SaveChanges(context)
                _licenseKeys.SaveChanges(context)
                _notes.SaveChanges(context)
                _participations.SaveChanges(context)
                _partners.SaveChanges(context)
                _projectParticipants.SaveChanges(context)
                _projectPartners.SaveChanges(context)
                _projects.SaveChanges(context)
                _sqlServers.SaveChanges(context)
                _syncClients.SaveChanges(context)
                _syncMasters.SaveChanges(context)
                _systemAccesses.SaveChanges(context)
                _systemFolders.SaveChanges(context)
                _systemPrograms.SaveChanges(context)
                _systems.SaveChanges(context)
                _systemUsers.SaveChanges(context)
                _visibilities.SaveChanges(context)

                ' This is the single commit point for everything the repositories placed in the
                ' context. If it throws, ClearChanges below is skipped, so the repositories'
                ' pending state is not reset and stays in place for the caller to deal with.
                context.SaveChanges()
                ' Runs only after the commit returned, so the next SaveChanges starts from
                ' repositories whose pending state has been reset.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Resets the same repositories that SaveChanges hands the context to, and no others. It
        ''' opens no context itself, so callers can also run it on its own to reset state without
        ''' touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements ICustomerUnitOfWork.ClearChanges
            _actions.ClearChanges()
            _addresses.ClearChanges()
            _categories.ClearChanges()
            _communications.ClearChanges()
            _companies.ClearChanges()
            _contacts.ClearChanges()
            _contactWays.ClearChanges()
            _contractArticles.ClearChanges()
            _contractItems.ClearChanges()
            _contracts.ClearChanges()
            _customers.ClearChanges()
            _deliveries.ClearChanges()
            _lorvatorAccounts.ClearChanges()
            _groups.ClearChanges()
            _licenseEntries.ClearChanges()
            _licenseKeys.ClearChanges()
            _notes.ClearChanges()
            _participations.ClearChanges()
            _partners.ClearChanges()
            _projectParticipants.ClearChanges()
            _projectPartners.ClearChanges()
            _projects.ClearChanges()
            _sqlServers.ClearChanges()
            _syncClients.ClearChanges()
            _syncMasters.ClearChanges()
            _systemAccesses.ClearChanges()
            _systemFolders.ClearChanges()
            _systemPrograms.ClearChanges()
            _systems.ClearChanges()
            _systemUsers.ClearChanges()
            _visibilities.ClearChanges()
        End Sub

        ''' <summary>
        ''' Returns String.Empty for null, blank or wrong-length input. Otherwise it returns the
        ''' first place name found for the postcode across twelve tables, or Nothing when no table
        ''' has a matching row.
        ''' </summary>
        Public Function GetCityFromPostCode(postCode As String) As String Implements ICustomerUnitOfWork.GetCityFromPostCode
            ' The check is on raw length only, with no trimming and no digit test. "1234" and "
            ' 12345" both return String.Empty without a query, while "ABCDE" passes and is
            ' searched.
            If String.IsNullOrWhiteSpace(postCode) OrElse postCode.Length <> 5 Then
                Return String.Empty
            End If

            ' A short-lived context is used only for this lookup and is disposed on return.
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly
                ' The connection is opened before the query is composed, so it is already open
                ' when FirstOrDefault sends the query.
                context.Database.Connection.Open

                ' Union composes the twelve per-table selections into one query, which runs when
                ' FirstOrDefault executes. That happens inside the Using block, before the context
                ' is disposed. If two tables hold "12345" with the same place name, that name
                ' appears once. If they hold two different names, both rows remain, and because no
                ' ordering is applied, this code does not fix which one is returned. FSTSet is
                ' matched through its Plz property, the other sets through PLZ.
                Return context.LebenslaufStationenSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort).
                    Union(context.ADRSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.LocationsSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.FSTSet.Where(Function(x) x.Plz = postCode).Select(Function(x) x.Ort)).
                    Union(context.FST_BetriebeSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.FST_FirmenSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.FST_OrganisationenSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.AnsprechpartnerSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.KundenSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.KundenbetriebeSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.KundenfirmenSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Union(context.TermineSet.Where(Function(x) x.PLZ = postCode).Select(Function(x) x.Ort)).
                    Distinct.FirstOrDefault
            End Using
        End Function
    End Class
End Namespace
