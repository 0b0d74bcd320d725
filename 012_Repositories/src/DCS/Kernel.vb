' Maps repository interfaces to implementing classes and builds component-system objects whose
' interface-typed properties are backed by newly created repositories. The constructor first
' discovers classes in this assembly that carry RepositoryComponent, then adds explicit bindings
' for interfaces still unbound. Get reads the properties of the requested interface and its base
' interfaces and creates a bound implementation for each one. Each implementation receives the
' context-factory delegates its attribute asks for. The instances are wrapped in a
' RepositoryFactory and handed to a dynamic proxy together with the context factory.
' RepositoryFactory then serves those instances by interface and passes SaveChanges and
' ClearChanges on to each one that is an IDataComponent.
Imports Models.DCS
Imports System.Reflection

Namespace DCS


    Public Class Kernel : Implements IDataComponentSystemKernel

        ''' <summary>
        ''' Held by value, since DataComponentContextFactory is a structure; its delegates feed both
        ''' the repository constructor arguments and the proxy returned by Get.
        ''' </summary>
        Private _contextFactory As DataComponentContextFactory

        ''' <summary>
        ''' Keyed by repository interface and valued by implementing class; FindDataComponents
        ''' replaces this initial dictionary during construction, and Bind only adds keys not yet
        ''' present.
        ''' </summary>
        Public DataComponentBindings As New Dictionary(Of Type, Type)

        Public Sub New(componentContextFactory As DataComponentContextFactory)
            _contextFactory = componentContextFactory
            ' Discovery must run before the explicit bindings because FindDataComponents assigns a
            ' new dictionary; calling it second would discard everything SetRepositoryBindings
            ' added.
            FindDataComponents()
            SetRepositoryBindings()
        End Sub

        Public Sub Bind(Of TInterface, TImplementation)()
            ' The first binding for an interface wins and later ones are ignored silently, so Bind
            ' cannot override a class found by attribute discovery.
            If DataComponentBindings.ContainsKey(GetType(TInterface)) Then Exit Sub
            DataComponentBindings.Add(GetType(TInterface), GetType(TImplementation))
        End Sub

        ''' <summary>
        ''' Because Bind skips existing keys, these entries only take effect for interfaces that
        ''' discovery left unbound; a listed class is still instantiated later only if it carries
        ''' RepositoryComponent.
        ''' </summary>
        Private Sub SetRepositoryBindings()

            Bind(Of Models.Common.IStatesRepository, Common.StatesRepository)()
            Bind(Of Models.Common.ITypesRepository, Common.TypesRepository)()
            Bind(Of Models.Common.ICategoriesRepository, Common.CategoriesRepository)()
            Bind(Of Models.Common.IGroupsRepository, Common.GroupsRepository)()
            Bind(Of Models.Common.IProtocolsRepository, Common.ProtocolsRepository)()
            Bind(Of Models.Remindings.IRemindingsRepository, Remindings.RemindingsRepository)()
            Bind(Of Models.Common.IHolidaysRepository, Common.HolidaysRepository)()
            Bind(Of Models.Documents.IAttachmentsRepository, Documents.AttachmentsRepository)()
            Bind(Of Models.Notes.INotesRepository, Common.NotesRepository)()
            Bind(Of Models.Participants.IParticipantsRepository, Participants.ParticipantsRepository)()

            Bind(Of Models.Assignment.IActivitiesRepository, Assignments.ActivitiesRepository)()
            Bind(Of Models.Assignment.ICompaniesRepository, Assignments.CompaniesRepository)()
            Bind(Of Models.Assignment.IBusinessesRepository, Assignments.BusinessesRepository)()
            Bind(Of Models.Assignment.IDepartmentsRepository, Assignments.DepartmentsRepository)()

            Bind(Of Models.Roadmaps.IRoadmapsRepository, Roadmaps.RoadmapsRepository)()

            Bind(Of Models.Roadmaps.Goals.IGoalsRepository, Roadmaps.Goals.GoalsRepository)()
            Bind(Of Models.Roadmaps.Chapters.IChapterRepository, Roadmaps.Chapters.ChaptersRepository)()

            Bind(Of Models.ServiceTrips.IServiceTripsRepository, ServiceTrips.ServiceTripsRepository)()
            Bind(Of Models.ServiceTrips.IServiceTripParticipantsRepository, ServiceTrips.ServiceTripParticipantsRepository)()

            Bind(Of Models.MeetingManagement.IMeetingAlternativesRepository, MeetingManagement.MeetingAlternativesRepository)()
            Bind(Of Models.MeetingManagement.IAlternativeVotingsRepository, MeetingManagement.AlternativesVotingsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingsRepository, MeetingManagement.MeetingsRepository)()
            Bind(Of Models.MeetingManagement.IParticipantsRepository, MeetingManagement.ParticipantsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingPollsRepository, MeetingManagement.MeetingPollsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingPollOptionsRepository, MeetingManagement.MeetingPollOptionsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingPollVotesRepository, MeetingManagement.MeetingPollVotesRepository)()
            Bind(Of Models.MeetingManagement.IMeetingTasksRepository, MeetingManagement.MeetingTasksRepository)()
            Bind(Of Models.MeetingManagement.ITopsRepository, MeetingManagement.TopsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingReservationsRepository, MeetingManagement.MeetingReservationsRepository)()
            Bind(Of Models.MeetingManagement.IMeetingListRepository, MeetingManagement.MeetingListRepository)()

            Bind(Of Models.TreeLists.ITreeListRepository, TreeLists.TreeListRepository)()
            Bind(Of Models.TreeLists.ITreeListItemRepository, TreeLists.TreeListItemRepository)()
            Bind(Of Models.SimpleList.ISimpleListRepository, SimpleList.SimpleListRepository)()
            Bind(Of Models.SimpleList.ISimpleListItemRepository, SimpleList.SimpleListItemRepository)()
            Bind(Of Models.TaskManagement.ITasksRepository, TaskManagement.TasksRepository)()
            Bind(Of Models.TaskManagement.ITaskHistoryEntriesRepository, TaskManagement.HistoryEntriesRepository)()
            Bind(Of Models.TaskManagement.ITaskMeetingsRepository, TaskManagement.MeetingLinksRepository)()
            Bind(Of Models.TaskManagement.IVersionInfoRepository, TaskManagement.VersionInfoRepository)()
            Bind(Of Models.TaskManagement.ITaskActionsRepository, TaskManagement.TaskActionsRepository)()
            Bind(Of Models.Feeds.IFeedsRepository, Feeds.FeedsRepository)()
            Bind(Of Models.TaskManagement.ITaskFoldersRepository, TaskManagement.FoldersRepository)()
            Bind(Of Models.TaskManagement.IUserStoryRepository, TaskManagement.UserStoryRepository)()
            Bind(Of Models.Feeds.IEmploymentsRepository, Feeds.EmploymentsRepository)()
            Bind(Of Models.EmployeePortal.IEmploymentsRepository, EmployeePortal.EmploymentsRepository)()
            Bind(Of Models.Employees.IEmploymentsRepository, Repositories.Employees.EmploymentsRepository)()

            Bind(Of Models.CustomerManagement.ICustomerProjectRepository, CustomerManagement.CustomerProjectsRepository)()
            Bind(Of Models.CustomerManagement.ICustomerAddressesRepository, CustomerManagement.CustomerAddressesRepository)()
            Bind(Of Models.CustomerManagement.ICustomerListRepository, CustomerManagement.CustomerListDataAccess)()

            Bind(Of Models.Events.IEventsRepository, Events.EventsRepository)()

            Bind(Of Models.Rooms.IReservationSeatingPlansRepository, Rooms.ReservationSeatingPlansRepository)()
            Bind(Of Models.Rooms.IRoomConditionsRepository, Rooms.RoomConditionsRepository)()
            Bind(Of Models.Rooms.IRoomReservationsRepository, Rooms.RoomReservationsRepository)()
            Bind(Of Models.Rooms.IRoomsRepository, Rooms.RoomsRepository)()
            Bind(Of Models.Rooms.ISeatingPlansRepository, Rooms.SeatingPlansRepository)()
            Bind(Of Models.Rooms.IReservedRoomsRepository, Rooms.ReservedRoomsRepository)()

        End Sub

        Private Sub FindDataComponents()
            Dim executingAssembly = System.Reflection.Assembly.GetAssembly(GetType(Kernel))
            ' Each type in the assembly is paired with the first interface GetInterfaces returns
            ' that is neither IDataComponent, Models.IRepository nor generic. A type becomes an
            ' entry if it has RepositoryComponent (inherited attributes included) and such an
            ' interface exists. ToDictionary throws ArgumentException if two components resolve to
            ' the same interface, which makes the constructor fail.
            DataComponentBindings = executingAssembly _
                .GetTypes() _
                .Select(Function(component) New With {
                    .component = component,
                    .compInterface = component.GetInterfaces().FirstOrDefault(Function(s) s IsNot GetType(IDataComponent) AndAlso s IsNot GetType(Models.IRepository) AndAlso s IsNot GetType(Models.IRepository) AndAlso Not s.IsGenericType)}) _
                .Where(Function(a) a.component.GetCustomAttributes(GetType(RepositoryComponent), True).Any AndAlso a.compInterface IsNot Nothing) _
                .Select(Function(a) New With {
                    .component = a.component,
                    .compInterface = a.compInterface}) _
                .ToDictionary(Function(v) v.compInterface, Function(k) k.component)
        End Sub

        Public Function [Get](Of TComponentSystem)() As TComponentSystem Implements IDataComponentSystemKernel.Get

            ' GetInterfaces lists every implemented interface, inherited ones included, but not
            ' the type itself. Passing IDataComponentSystem directly, or a type unrelated to it,
            ' therefore yields Nothing.
            If Not GetType(TComponentSystem).GetInterfaces().Contains(GetType(Models.IDataComponentSystem)) Then
                Return Nothing
            End If
            ' Each call creates new repository instances through Activator rather than reusing
            ' those built for an earlier proxy.
            Dim repositories = InstantiateRepositories(GetSystemRepositoriesInterfaces(Of TComponentSystem))
            Return New DynamicInterfaceProxy.DynamicProxyFactory(Of DynamicDataComponentSystemsProxy)(New DynamicInterfaceProxy.DynamicInterfaceImplementor()).CreateDynamicProxy(Of TComponentSystem)(_contextFactory, repositories)

        End Function

        ''' <summary>
        ''' Collects interface-typed properties from TComponentSystem and the interfaces it extends,
        ''' each interface once.
        ''' </summary>
        Private Function GetSystemRepositoriesInterfaces(Of TComponentSystem)() As IEnumerable(Of Type)
            Dim compSystemType = GetType(TComponentSystem)
            ' GetInterfaces on an interface excludes the interface itself, hence the Concat.
            ' Example: ISystem inheriting IBase, where both expose an IRoomsRepository property,
            ' yields IRoomsRepository a single time after Distinct.
            Dim systemInterfaces = compSystemType.GetInterfaces().Concat({compSystemType})
            Return systemInterfaces.SelectMany(Function(s) s.GetProperties()).Where(Function(s) s.PropertyType.IsInterface).Select(Function(s) s.PropertyType).Distinct()
        End Function

        Private Function InstantiateRepositories(repositoriesInterfaces As IEnumerable(Of Type)) As RepositoryFactory
            Dim repositories As New Dictionary(Of Type, Object)
            ' Null or empty input yields an empty factory rather than Nothing, so the proxy always
            ' receives a RepositoryFactory.
            If repositoriesInterfaces Is Nothing OrElse Not repositoriesInterfaces.Any Then Return New RepositoryFactory(repositories)
            Dim repositoryType As Type = Nothing
            For Each repInterface In repositoriesInterfaces
                ' Interfaces with no binding, or bound to a class lacking RepositoryComponent, are
                ' skipped without error. Asking for them later makes the generic GetRepository
                ' throw RepositoryNotFoundException, while the Type overload returns Nothing. Add
                ' cannot meet a duplicate key because the input was made distinct.
                If DataComponentBindings.TryGetValue(repInterface, repositoryType) Then
                    If repositoryType.GetCustomAttributes(GetType(RepositoryComponent), True).Any Then repositories.Add(repInterface, InstantiateRepository(repositoryType))
                End If
            Next
            Return New RepositoryFactory(repositories)

        End Function

        Private Function InstantiateRepository(repositoryType As Type) As Object
            Try
                Dim attribute = CType( repositoryType.GetCustomAttributes(GetType(RepositoryComponent), True)?.FirstOrDefault,RepositoryComponent)
                Dim neededParams = attribute?.NeededParameters
                ' The attribute's NeededParameters become the constructor arguments, so
                ' Activator.CreateInstance needs a public constructor whose parameters match those
                ' delegates in the same order.
                Return Activator.CreateInstance(repositoryType, GetRepositoryArguments(neededParams))
            Catch ex As Exception
                ' Any failure here, such as no matching constructor or an exception thrown inside
                ' it, surfaces as CreateRepositoryException for this type.
                Throw New CreateRepositoryException(repositoryType)
            End Try

        End Function

        Private Function GetRepositoryArguments(arguments As IEnumerable(Of Type)) As Object()
            ' Nothing or an empty list produces no arguments, so the parameterless constructor is
            ' used.
            If arguments Is Nothing OrElse Not arguments.Any Then Return {}
            Dim argumentsList As New List(Of Object)
            For Each argument In arguments
                ' Each requested type is matched exactly against the two factory delegates, and
                ' the attribute's order is kept. Other types add nothing, so the array can be
                ' shorter than the list: (Func(Of Entities), Func(Of LiteDatabase)) gives two
                ' arguments, while (Func(Of Entities), GetType(String)) gives one.
                If argument Is GetType(Func(Of Lorvator.DataModels.HumanResources.Entities)) Then
                    argumentsList.Add(_contextFactory.ContextFactory)
                ElseIf argument Is GetType(Func(Of LiteDB.LiteDatabase)) Then
                    argumentsList.Add(_contextFactory.LocalDbFactory)
                End If
            Next
            Return argumentsList.ToArray

        End Function

    End Class
    ''' <summary>
    ''' Holds one repository instance per interface for a single component system and applies save
    ''' and clear operations across all of them.
    ''' </summary>
    Public Class RepositoryFactory

        Dim _repositories As Dictionary(Of Type, Object)

        Public Sub New(repositories As Dictionary(Of Type, Object))
            If repositories Is Nothing Then Throw New ArgumentNullException(NameOf(repositories))
            _repositories = repositories
        End Sub

        ''' <summary>
        ''' Looks up by exact interface type; a missing entry throws instead of returning Nothing.
        ''' </summary>
        Public Function GetRepository(Of TRepositoryInterface)() As TRepositoryInterface

            Dim repository As Object = Nothing
            If _repositories.TryGetValue(GetType(TRepositoryInterface), repository) Then
                Return repository
            Else
                Throw New RepositoryNotFoundException(Of TRepositoryInterface)
            End If

        End Function

        ''' <summary>
        ''' Lenient counterpart of the generic overload, returning Nothing when the type has no
        ''' instance.
        ''' </summary>
        Public Function GetRepository(type As Type) As Object

            Dim repository As Object = Nothing
            If _repositories.TryGetValue(type, repository) Then
                Return repository
            End If
            Return Nothing

        End Function

        Public Sub SaveChanges(context As DataComponentContext)
            ' Every held repository that implements IDataComponent receives the same context, in
            ' dictionary enumeration order; the others are skipped.
            For Each kvp In _repositories
                Dim dataComponent = TryCast(kvp.Value, IDataComponent)
                If dataComponent IsNot Nothing Then
                    dataComponent.SaveChanges(context)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirrors SaveChanges, letting each IDataComponent repository drop its pending changes
        ''' without needing a context.
        ''' </summary>
        Public Sub ClearChanges()
            For Each kvp In _repositories
                Dim dataComponent = TryCast(kvp.Value, IDataComponent)
                If dataComponent IsNot Nothing Then
                    dataComponent.ClearChanges()
                End If
            Next
        End Sub


    End Class

End Namespace
