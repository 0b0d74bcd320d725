' Unit of work for the customer area that groups many repositories behind read-only properties.
' They reach from customers, projects, contacts and processes to systems, licenses, contracts,
' cashbook accounts and sync. The unit also adds SaveChanges, ClearChanges and a postcode lookup
' of its own. It follows the unit-of-work pattern, where changes made through its repositories are
' written or dropped by the unit's two change methods rather than repository by repository.
Imports Models.Assignment
Imports Models.CustomerManagement
Imports Models.Common
Imports Models.MeetingManagement
Imports Models.Notes
Imports Models.Repositories
Imports Models.Rooms
Imports Models.TaskManagement
Imports Models.Events
Imports Models.Cashbook

Namespace CustomerManagement.DataAccess
    Public Interface ICustomerUnitOfWork

        ''' <summary>
        ''' Offers a separate list repository next to the Customers property below; each has its own
        ''' interface type.
        ''' </summary>
        ReadOnly Property ListCustomers As ICustomerListRepository

        ReadOnly Property Businesses As IBusinessesRepository

        ReadOnly Property Departments As IDepartmentsRepository

        ReadOnly Property Categories As ICategoriesRepository

        ReadOnly Property Groups As IGroupsRepository

        ReadOnly Property SqlServers As ISqlServersRepository

        ReadOnly Property Customers As ICustomersRepository

        ReadOnly Property Actions As ICustomerActionsRepository

        ReadOnly Property Companies As ICustomerCompaniesRepository

        ReadOnly Property Partners As ICustomerPartnersRepository

        ReadOnly Property Projects As ICustomerProjectRepository

        ''' <summary>
        ''' This property and the next two use the generic repository over a plain entity type
        ''' instead of a dedicated interface.
        ''' </summary>
        ReadOnly Property ProjectParticipants As IGenericRepository(Of CustomerProjectParticipant)

        ReadOnly Property ProjectPartners As IGenericRepository(Of CustomerProjectPartner)

        ReadOnly Property Deliveries As IGenericRepository(Of DeliveryInfo)

        ReadOnly Property Processes As IProcessesRepository

        ReadOnly Property Addresses As ICustomerAddressesRepository

        ReadOnly Property Contacts As IContactsRepository

        ReadOnly Property ContactWays As IContactWaysRepository

        ReadOnly Property Meetings As IMeetingListRepository

        ReadOnly Property Participations As IParticipationsRepository

        ReadOnly Property Events As IEventsRepository

        ReadOnly Property RoomReservations As IRoomReservationsRepository

        ReadOnly Property Notes As INotesRepository

        ReadOnly Property Tasks As ITasksRepository

        ReadOnly Property Systems As ISystemsRepository

        ReadOnly Property SystemAccesses As ISystemAccessesRepository

        ReadOnly Property SystemFolders As ISystemFoldersRepository

        ReadOnly Property SystemPrograms As ISystemProgramsRepository

        ReadOnly Property SystemUsers As ISystemUsersRepository

        ReadOnly Property LicenseKeys As ILicenseKeysRepository

        ReadOnly Property LicenseEntries As ILicenseEntriesRepository

        ReadOnly Property Contracts As IContractsRepository

        ReadOnly Property ContractArticles As IContractArticlesRepository

        ReadOnly Property ContractItems As IContractItemsRepository

        ReadOnly Property Types As ITypesRepository

        ReadOnly Property States As IStatesRepository

        ReadOnly Property Visibilities As ICustomerVisibilitiesRepository

        ReadOnly Property Communications As ICommunicationsRepository

        ''' <summary>
        ''' The cash book's money and Lorvator accounts are reachable from the customer side.
        ''' </summary>
        ReadOnly Property MoneyAccounts As Models.Assignment.IMoneyAccountsRepository

        ''' <summary>
        ''' Resolves ILorvatorAccountsRepository through the imported namespaces, whereas the
        ''' MoneyAccounts property above names Models.Assignment explicitly, which ties its
        ''' interface name to that namespace even though Models.Cashbook is imported too.
        ''' </summary>
        ReadOnly Property LorvatorAccounts As ILorvatorAccountsRepository

        ReadOnly Property SystemSyncClients As ISyncClientsRepository

        ReadOnly Property SyncMasters As ISyncMastersRepository

        ''' <summary>
        ''' Sits on the unit next to SaveChanges; in the unit-of-work pattern it drops pending
        ''' changes instead of writing them.
        ''' </summary>
        Sub ClearChanges()

        Sub SaveChanges()

        ''' <summary>
        ''' Offers a city-from-postcode lookup directly on the unit, much like GetCityFromPostcode
        ''' on ISearchPostcodeCommad.
        ''' </summary>
        Function GetCityFromPostCode(postCode As String) As String

    End Interface
End Namespace
