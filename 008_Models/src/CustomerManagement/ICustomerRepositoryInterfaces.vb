' Declares the customer-management repository contracts. Most pair Add, Delete and MarkAsChanged
' with ClearChanges and SaveChanges, and add lookups taking one id or a batch of parent ids. Child
' data is reached by walking ids downward, for example customer to contacts through
' GetCustomerContacts, then contacts to contact ways through GetContactWays. Likewise, a customer
' leads to license keys and the keys lead to license entries. ICustomerListRepository declares
' only queries, and the data component interfaces each expose one repository property.
' ContactPersonSearchFields at the top is only an alias for ContactSearchFields.
Imports ContactPersonSearchFields = Models.CustomerManagement.ContactSearchFields
Imports Models.TaskManagement
Imports Models.CustomerManagement
Imports Models.Repositories
Imports HumanResourcesEnums


Namespace CustomerManagement
    Public Interface ICustomerAddressesDataComponent
        ReadOnly Property CustomerAddresses As ICustomerAddressesRepository
    End Interface

    Public Interface ICustomerProjectDataComponent
        ReadOnly Property CustomerProjects As ICustomerProjectRepository
    End Interface

    ''' <summary>
    ''' Visibilities use the shared Common.Visibility entity. GetVisibleCustomerIds returns bare
    ''' customer ids for a set of businesses and departments, which fit the batch lookups such as
    ''' ICustomersRepository.GetCustomers.
    ''' </summary>
    Public Interface ICustomerVisibilitiesRepository

        Sub Add(visibility As Common.Visibility)
        Sub Delete(visibility As Common.Visibility)

        Sub MarkAsChanged(visibility As Common.Visibility)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetVisibleCustomerIds(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IEnumerable(Of Guid)
        Function GetVisibilities(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Common.Visibility)

    End Interface

    ''' <summary>
    ''' Customer lookups come in three shapes: one id, a batch of ids, or all customers. The finders
    ''' by name, address, phone number and e-mail return IList, so matches can be counted and
    ''' indexed.
    ''' </summary>
    Public Interface ICustomersRepository
        Sub Add(customer As Customer)

        Function GetCustomer(customerId As Guid) As Customer
        Function GetCustomers(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Customer)

        Function GetAllCustomers() As IEnumerable(Of Customer)
        Function GetCustomersForName(name As String) As IList(Of Customer)

        ''' <summary>
        ''' Address matching takes street, post code and city as three separate strings.
        ''' </summary>
        Function GetCustomersByAddress(ByVal street As String, ByVal postCode As String, ByVal city As String) As IList(Of Customer)
        Function GetCustomersByTelefone(ByVal number As String) As IList(Of Customer)
        Function GetCustomersByEmail(ByVal mail As String) As IList(Of Customer)


    End Interface

    Public Interface ICommunicationsRepository
        Sub Add(communication As CustomerCommunication)
        Sub Delete(communication As CustomerCommunication)
        Sub MarkAsChanged(communication As CustomerCommunication)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetCommunications(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerCommunication)
    End Interface

    ''' <summary>
    ''' Contact ways hang off contacts, not customers, so the ids passed here are Contact ids, such
    ''' as those of records returned by IContactsRepository.GetCustomerContacts.
    ''' </summary>
    Public Interface IContactWaysRepository
        Sub Add(way As ContactWay)
        Sub Delete(way As ContactWay)
        Sub MarkAsChanged(way As ContactWay)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetContactWays(customerContactIds As IEnumerable(Of Guid)) As IList(Of ContactWay)
    End Interface

    Public Interface IContactsRepository
        Sub Add(contact As Contact)
        Sub Delete(contact As Contact)
        Sub MarkAsChanged(contact As Contact)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetContact(id As Guid) As Contact
        Function GetCustomerContacts(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Contact)
    End Interface

    Public Interface IContractArticlesRepository
        Sub Add(article As ContractArticle)
        Sub Delete(article As ContractArticle)
        Sub MarkAsChanged(article As ContractArticle)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetArticle(id As Guid) As ContractArticle
        ''' <summary>
        ''' Calling GetArticles with no argument passes Nothing as the filter.
        ''' </summary>
        Function GetArticles(Optional filter As ContractArticlesFilter = Nothing) As IEnumerable(Of ContractArticle)
    End Interface

    Public Interface IContractItemsRepository
        Sub Add(item As ContractItem)
        Sub Delete(item As ContractItem)
        Sub MarkAsChanged(item As ContractItem)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetItem(id As Guid) As ContractItem
        ''' <summary>
        ''' Items are fetched by contract ids, which IContractsRepository.GetCustomerContracts can
        ''' supply for one customer.
        ''' </summary>
        Function GetItemsInContracts(contractIds As IEnumerable(Of Guid)) As IEnumerable(Of ContractItem)
    End Interface

    Public Interface ICustomerActionsRepository
        Sub Add(action As CustomerAction)
        Sub Delete(action As CustomerAction)
        Sub MarkAsChanged(action As CustomerAction)
        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' Actions have no parent id, so GetActions takes no arguments.
        ''' </summary>
        Function GetActions() As IEnumerable(Of CustomerAction)
    End Interface

    Public Interface ICustomerAddressesRepository
        Sub Add(address As CustomerAddress)
        Sub Delete(address As CustomerAddress)
        Sub MarkAsChanged(address As CustomerAddress)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetAddress(id As Guid) As CustomerAddress
        Function GetCustomerAddresses(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerAddress)
    End Interface

    ''' <summary>
    ''' Companies follow the same shape as addresses: one by id, or all those belonging to a batch
    ''' of customer ids.
    ''' </summary>
    Public Interface ICustomerCompaniesRepository
        Sub Add(company As CustomerCompany)
        Sub Delete(company As CustomerCompany)
        Sub MarkAsChanged(company As CustomerCompany)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetCompany(id As Guid) As CustomerCompany
        Function GetCustomerCompanies(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerCompany)
    End Interface

    ''' <summary>
    ''' Groups contacts with their contact ways, so both ends of the contact-to-way link come from
    ''' one object.
    ''' </summary>
    Public Interface ICustomerContactPersonInfoUnitOfWork
        ReadOnly Property Contacts As IContactsRepository
        ReadOnly Property ContactWays As IContactWaysRepository
    End Interface

    Public Interface ICustomerListDataComponent
        ReadOnly Property CustomerList As ICustomerListRepository
    End Interface

    ''' <summary>
    ''' Declares only queries; GetStates returns Common.FilterData(Of Guid) entries.
    ''' </summary>
    Public Interface ICustomerListRepository
        Function GetStates() As IEnumerable(Of Common.FilterData(Of Guid))
        Function GetCustomer(id As Guid) As Customer
        ''' <summary>
        ''' Combines a free-text string with business and department scopes and a
        ''' CustomerSearchOptions value. A default CustomerSearchOptions has every flag set to
        ''' False.
        ''' </summary>
        Function SearchCustomers(searchString As String, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), options As CustomerSearchOptions) As IList(Of Customer)
        ''' <summary>
        ''' These two overloads differ only in the search-fields type. This one takes
        ''' CustomerSearchFields, and the next takes ContactSearchFields under its
        ''' ContactPersonSearchFields alias.
        ''' </summary>
        Function GetCustomers(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As CustomerSearchFields) As IEnumerable(Of Customer)
        Function GetCustomers(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As ContactPersonSearchFields) As IEnumerable(Of Customer)
        ''' <summary>
        ''' Takes the same ContactSearchFields type but returns CustomerSearchResult rows instead of
        ''' Customer objects.
        ''' </summary>
        Function SearchByContact(searchOptions As ContactSearchFields) As IEnumerable(Of CustomerSearchResult)
    End Interface

    ''' <summary>
    ''' Partners are read for one customer id at a time, unlike the batch lookups elsewhere in the
    ''' file.
    ''' </summary>
    Public Interface ICustomerPartnersRepository
        Sub Add(partner As CustomerPartner)
        Sub Delete(partner As CustomerPartner)
        Sub MarkAsChanged(partner As CustomerPartner)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetPartner(id As Guid) As CustomerPartner
        Function GetCustomerPartners(customerId As Guid) As IEnumerable(Of CustomerPartner)
    End Interface

    ''' <summary>
    ''' License entries are read by key ids, and keys by customer id. Getting a customer's entries
    ''' takes two calls: GetCustomerKeys, then GetKeyEntries with those keys' ids.
    ''' </summary>
    Public Interface ILicenseEntriesRepository
        Sub Add(entry As LicenseEntry)
        Sub Delete(entry As LicenseEntry)
        Sub MarkAsChanged(entry As LicenseEntry)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetEntry(id As Guid) As LicenseEntry
        Function GetKeyEntries(keyIds As IEnumerable(Of Guid)) As IEnumerable(Of LicenseEntry)
    End Interface

    Public Interface ILicenseKeysRepository
        Sub Add(key As LicenseKey)
        Sub Delete(key As LicenseKey)
        Sub MarkAsChanged(key As LicenseKey)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetKey(id As Guid) As LicenseKey
        Function GetCustomerKeys(customerId As Guid) As IEnumerable(Of LicenseKey)
    End Interface

    Public Interface IListProjectsRepository
        ''' <summary>
        ''' Returns lightweight ListProject rows for one employment.
        ''' </summary>
        Function GetEmploymentProjects(employmentId As Guid) As IList(Of ListProject)
    End Interface

    Public Interface IParticipationsRepository
        Sub Add(participation As CustomerParticipation)
        Sub Delete(participation As CustomerParticipation)
        Sub MarkAsChanged(participation As CustomerParticipation)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetParticipations(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerParticipation)
    End Interface

    ''' <summary>
    ''' Processes are only read, either singly by id or in bulk by customer ids.
    ''' </summary>
    Public Interface IProcessesRepository
        Function GetProcess(id As Guid) As CustomerProcess
        Function GetProcesses(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerProcess)
    End Interface
End Namespace
