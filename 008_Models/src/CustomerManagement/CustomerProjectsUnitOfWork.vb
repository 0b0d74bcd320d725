' Declares the unit of work for customer projects and the project repository itself. The unit
' exposes thirteen repositories: projects, tasks, categories, groups, states, meetings, addresses,
' task folders, customers, participants, partners, project rights and employments. It also
' declares one SaveChanges for the whole unit. The repository reuses IGenericRepository(Of
' CustomerProject) and adds lookups by id, by id list, per customer, per contact and per
' employment.
Imports Models.TaskManagement
Imports Models.CustomerManagement
Imports Models.Common
Imports Models.Repositories
Imports HumanResourcesEnums
Imports Models.MeetingManagement
Imports Models.Employees

Namespace CustomerManagement

    Public Interface ICustomerProjectsUnitOfWork

        ReadOnly Property CustomerProjects As ICustomerProjectRepository
        ReadOnly Property Tasks As ITasksRepository
        ReadOnly Property Categories As ICategoriesRepository
        ReadOnly Property Groups As IGroupsRepository
        ReadOnly Property States As IStatesRepository
        ReadOnly Property Meetings As IMeetingListRepository
        ReadOnly Property CustomerAdresses As ICustomerAddressesRepository
        ''' <summary>
        ''' Projects is typed ITaskFoldersRepository and is a different repository from
        ''' CustomerProjects.
        ''' </summary>
        ReadOnly Property Projects As ITaskFoldersRepository
        ReadOnly Property Customer As ICustomersRepository
        ''' <summary>
        ''' Participants and partners use IGenericRepository(Of T) instead of dedicated interfaces.
        ''' </summary>
        ReadOnly Property CustomerProjectParticipants As IGenericRepository(Of CustomerProjectParticipant)
        ReadOnly Property CustomerProjectPartner As IGenericRepository(Of CustomerProjectPartner)
        ReadOnly Property ProjectRights As IProjectRightsRepository
        ReadOnly Property Employments As IEmploymentsRepository

        Sub SaveChanges()
    End Interface

    ''' <summary>
    ''' Inherits the generic CustomerProject repository, so the members below only add
    ''' project-specific lookups.
    ''' </summary>
    Public Interface ICustomerProjectRepository
        Inherits IGenericRepository(Of CustomerProject)

        ''' <summary>
        ''' The single lookup returns one CustomerProject, while the batch form returns an IList.
        ''' </summary>
        Function GetProject(ByVal id As Guid) As CustomerProject
        Function GetProjects(ByVal ids As IEnumerable(Of Guid)) As IList(Of CustomerProject)

        ''' <summary>
        ''' get customer projects
        ''' </summary>
        ''' <param name="customerId">Customer Id</param>
        ''' <param name="visibilityLevel">The visibility relative of the customer for the employment</param>
        ''' <param name="getDeleted">Value that indicates if deleted projects have to be included in the result or not</param>
        Function GetCustomerProjects(ByVal customerId As Guid, ByVal visibilityLevel As Sichtbarkeitslevel, ByVal getDeleted As Boolean) As IList(Of CustomerProject)

        ''' <summary>
        ''' get customer contact projects
        ''' </summary>
        ''' <param name="contactId">ContactId</param>
        Function GetCustomerContactProjects(ByVal contactId As Guid) As IList(Of CustomerProject)

        ''' <summary>
        ''' The second overload also takes an IQuery(Of CustomerProject) alongside the employment
        ''' id.
        ''' </summary>
        Function GetProjectsForEmployment(ByVal employmentId As Guid) As IEnumerable(Of CustomerProject)
        Function GetProjectsForEmployment(ByVal employmentId As Guid, ByVal query As IQuery(Of CustomerProject)) As IEnumerable(Of CustomerProject)

    End Interface

End Namespace
