' Bundles thirteen repositories for customer projects, tasks, categories, groups, states,
' meetings, addresses, task folders, customers, participants, partners, project rights and
' employments behind one interface, and builds all of them from the same context factory. Callers
' work through the read-only properties and then call SaveChanges. SaveChanges creates one new
' context, opens its connection, and passes that context to five of the repositories: addresses,
' participants, partners, tasks and customer projects. It then commits the context once. The other
' repositories are exposed here but are not given the save context.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.TaskManagement

Namespace CustomerManagement
    Public Class CustomerProjectUnitOfWork
        Implements ICustomerProjectsUnitOfWork

#Region "Private Properties"
        ''' <summary>
        ''' Each field is set in the constructor and returned unchanged by the matching read-only
        ''' property below, so callers always get the same repository instance from this object.
        ''' </summary>
        Dim _customerProjects As CustomerProjectsRepository
        Dim _tasks As TaskManagement.TasksRepository
        Dim _categories As Common.CategoriesRepository
        Dim _groups As Common.GroupsRepository
        Dim _states As Common.StatesRepository
        Dim _meetings As MeetingManagement.MeetingListRepository
        Dim _customerAdresses As CustomerAddressesRepository
        Dim _projects As TaskManagement.FoldersRepository
        Dim _customer As CustomersRepository
        Dim _customerProjectParticipants As ProjectParticipantsRepository
        Dim _customerProjectPartner As ProjectPartnersRepository
        Dim _rights As TaskManagement.ProjectRightsRepository
        Dim _employments As Employees.EmploymentsRepository
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Every property returns the concrete repository typed as its interface. Nothing is
        ''' created lazily, so after construction none of them is Nothing.
        ''' </summary>
        Public ReadOnly Property CustomerProjects As ICustomerProjectRepository Implements ICustomerProjectsUnitOfWork.CustomerProjects
            Get
                Return _customerProjects
            End Get
        End Property

        Public ReadOnly Property Tasks As ITasksRepository Implements ICustomerProjectsUnitOfWork.Tasks
            Get
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements ICustomerProjectsUnitOfWork.Categories
            Get
                Return _categories
            End Get
        End Property

        Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements ICustomerProjectsUnitOfWork.Groups
            Get
                Return _groups
            End Get
        End Property

        Public ReadOnly Property States As Models.Common.IStatesRepository Implements ICustomerProjectsUnitOfWork.States
            Get
                Return _states
            End Get
        End Property

        Public ReadOnly Property Meetings As Models.MeetingManagement.IMeetingListRepository Implements ICustomerProjectsUnitOfWork.Meetings
            Get
                Return _meetings
            End Get
        End Property

        Public ReadOnly Property CustomerAdresses As ICustomerAddressesRepository Implements ICustomerProjectsUnitOfWork.CustomerAdresses
            Get
                Return _customerAdresses
            End Get
        End Property

        Public ReadOnly Property Projects As ITaskFoldersRepository Implements ICustomerProjectsUnitOfWork.Projects
            Get
                Return _projects
            End Get
        End Property

        Public ReadOnly Property Customer As ICustomersRepository Implements ICustomerProjectsUnitOfWork.Customer
            Get
                Return _customer
            End Get
        End Property

        Public ReadOnly Property CustomerProjectParticipants As Models.Repositories.IGenericRepository(Of CustomerProjectParticipant) Implements ICustomerProjectsUnitOfWork.CustomerProjectParticipants
            Get
                Return _customerProjectParticipants
            End Get
        End Property

        Public ReadOnly Property CustomerProjectPartner As Models.Repositories.IGenericRepository(Of Models.CustomerManagement.CustomerProjectPartner) Implements ICustomerProjectsUnitOfWork.CustomerProjectPartner
            Get
                Return _customerProjectPartner
            End Get
        End Property

        Public ReadOnly Property ProjectRights As IProjectRightsRepository Implements ICustomerProjectsUnitOfWork.ProjectRights
            Get
                Return _rights
            End Get
        End Property

        Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ICustomerProjectsUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The factory is kept so SaveChanges can create its own context, separate from anything
        ''' the repositories do with the same factory.
        ''' </summary>
        Dim _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Every repository receives the same factory, so all of them work against the same kind of
        ''' context.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            ' This check runs before any repository is built, so a null factory fails immediately
            ' with the parameter name instead of failing later inside a repository.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
            _customerProjects = New CustomerProjectsRepository(contextFactory)
            _tasks = New TaskManagement.TasksRepository(contextFactory)
            _categories = New Common.CategoriesRepository(contextFactory)
            _groups = New Common.GroupsRepository(contextFactory)
            _states = New Common.StatesRepository(contextFactory)
            _meetings = New MeetingManagement.MeetingListRepository(contextFactory)
            _customerAdresses = New CustomerAddressesRepository(contextFactory)
            _projects = New TaskManagement.FoldersRepository(contextFactory)
            _customer = New CustomersRepository(contextFactory)
            _customerProjectParticipants = New ProjectParticipantsRepository(contextFactory)
            _customerProjectPartner = New ProjectPartnersRepository(contextFactory)
            _rights = New Repositories.TaskManagement.ProjectRightsRepository(contextFactory)
            _employments = New Repositories.Employees.EmploymentsRepository(contextFactory)
        End Sub

        Public Sub SaveChanges() Implements ICustomerProjectsUnitOfWork.SaveChanges
            ' Using disposes the context even when a repository save throws. In that case the
            ' final c.SaveChanges is never reached.
            Using c = _contextFactory.Invoke()
                ' The connection is opened explicitly so it stays open for all the repository
                ' calls and the final commit, rather than being opened and closed for each
                ' operation.
                c.Database.Connection.Open()

                ' Each of these repositories receives the same context c, so whatever they stage
                ' there is committed together by the single c.SaveChanges call at the end.
                _customerAdresses.SaveChanges(c)


                _customerProjectParticipants.SaveChanges(c)
                _customerProjectPartner.SaveChanges(c)

                _tasks.SaveChanges(c)

                _customerProjects.SaveChanges(c)

                ' This is the one commit for everything staged on c. Any exception propagates to
                ' the caller after the Using block disposes the context.
                c.SaveChanges()
            End Using
        End Sub
    End Class
End Namespace
