' Loads everything linked to one customer contact through the unit of work: events, meetings, room
' reservations, projects and tasks. Each kind is exposed as a bindable list property.
' LoadContactLinksAsync runs all five queries together on one background task and assigns the five
' properties only after the await. Failures are routed to the exception handler from the services
' factory instead of being thrown to the caller. BusyOperations is raised and lowered around each
' load, so overlapping loads are counted instead of clearing each other's busy state.
Imports System.Threading
Imports Models.CustomerManagement
Imports Models.Events
Imports Models.MeetingManagement
Imports Models.Rooms
Imports Models.TaskManagement
Imports ViewModels.CustomerManagement.DataAccess
Imports ViewModels.Services

Namespace CustomerManagement
    Public Class ContactLinksViewModel
        Inherits ViewModelBase

#Region "Fields"

        ''' <summary>
        ''' The source for all five link queries.
        ''' </summary>
        Private _repository As ICustomerUnitOfWork
        ''' <summary>
        ''' Supplies the exception handler and the localized error text used when a load fails.
        ''' </summary>
        Private _services As IServicesFactory
        Private _commands As ICustomerModuleCommandsFactory
        ''' <summary>
        ''' This field and the four below stay Nothing until the first successful load, so bindings
        ''' must tolerate Nothing.
        ''' </summary>
        Private _events As IEnumerable(Of ListEvent)
        Private _meetings As IEnumerable(Of ListMeeting)
        Private _projects As IEnumerable(Of CustomerProject)
        Private _roomReservations As IEnumerable(Of RoomReservation)
        Private _tasks As IEnumerable(Of TaskData)

#End Region ' Fields

#Region "Constructor"

        ''' <summary>
        ''' All three dependencies are required. A Nothing argument throws ArgumentNullException
        ''' naming that parameter.
        ''' </summary>
        Public Sub New(repository As ICustomerUnitOfWork, services As IServicesFactory,
                       commands As ICustomerModuleCommandsFactory)
            If repository Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            End If
            If services Is Nothing Then
                Throw New ArgumentNullException(NameOf(services))
            End If
            If commands Is Nothing Then
                Throw New ArgumentNullException(NameOf(commands))
            End If
            _repository = repository
            _services = services
            _commands = commands
        End Sub

#End Region ' Constructor

#Region "Public Properties"

        Public Property Events As IEnumerable(Of ListEvent)
            Get
                Return _events
            End Get
            Set
                ' The change is raised only when a different object is assigned. Every load builds
                ' new lists, so each successful load notifies even when the content is unchanged.
                If Not Equals(_events, Value) Then
                    _events = Value
                    OnPropertyChanged(NameOf(Events))
                End If
            End Set
        End Property

        Public Property Meetings As IEnumerable(Of ListMeeting)
            Get
                Return _meetings
            End Get
            Set
                If Not Equals(_meetings, Value) Then
                    _meetings = Value
                    OnPropertyChanged(NameOf(Meetings))
                End If
            End Set
        End Property

        Public Property Projects As IEnumerable(Of CustomerProject)
            Get
                Return _projects
            End Get
            Set
                If Not Equals(_projects, Value) Then
                    _projects = Value
                    OnPropertyChanged(NameOf(Projects))
                End If
            End Set
        End Property

        Public Property RoomReservations As IEnumerable(Of RoomReservation)
            Get
                Return _roomReservations
            End Get
            Set
                If Not Equals(_roomReservations, Value) Then
                    _roomReservations = Value
                    OnPropertyChanged(NameOf(RoomReservations))
                End If
            End Set
        End Property

        Public Property Tasks As IEnumerable(Of TaskData)
            Get
                Return _tasks
            End Get
            Set
                If Not Equals(_tasks, Value) Then
                    _tasks = Value
                    OnPropertyChanged(NameOf(Tasks))
                End If
            End Set
        End Property

#End Region ' Public Properties

#Region "Private Helper"

        ''' <summary>
        ''' Runs on a background thread. Each query is sorted by its display text and materialized
        ''' with ToList, so no deferred query runs later on the caller's thread. The tuple order is
        ''' events, meetings, reservations, projects, tasks: Item3 holds the reservations and Item4
        ''' the projects.
        ''' </summary>
        Private Function GetContactLinks(contactId As Guid) _
            As Tuple(Of IEnumerable(Of ListEvent), IEnumerable(Of ListMeeting), IEnumerable(Of RoomReservation), _
                        IEnumerable(Of CustomerProject), IEnumerable(Of TaskData))
            Dim loadedEvents = _repository.Events.GetCustomerContactEvents(contactId).OrderBy(
                Function(ev) ev.Name).ToList()
            Dim loadedMeetings = _repository.Meetings.GetCustomerContactMeetings(contactId).OrderBy(
                Function(meeting) meeting.Title).ToList()
            Dim reservations = _repository.RoomReservations.GetCustomerContactReservations(contactId).OrderBy(
                Function(room) room.RoomName).ToList()
            Dim projects = _repository.Projects.GetCustomerContactProjects(contactId).OrderBy(
                Function(part) part.Name).ToList()
            Dim loadedTasks = _repository.Tasks.GetCustomerContactTasks(contactId).OrderBy(
                Function(taskItem) taskItem.Name).ToList()
            Return New Tuple(Of IEnumerable(Of ListEvent), IEnumerable(Of ListMeeting), IEnumerable(Of RoomReservation), _
                                IEnumerable(Of CustomerProject), IEnumerable(Of TaskData))(loadedEvents, loadedMeetings, reservations, _
                                projects, loadedTasks)
        End Function

#End Region

#Region "Load Data"

        Public Async Function LoadContactLinksAsync(contactId As Guid) As Task
            Try
                Me.BusyOperations += 1
                ' The lambda captures contactId, and the properties are set only after Await, so
                ' change notifications are raised on the caller's context.
                Dim result = Await Task.Run(Function() GetContactLinks(contactId))
                Me.Events = result.Item1
                Me.Meetings = result.Item2
                Me.RoomReservations = result.Item3
                Me.Projects = result.Item4
                Me.Tasks = result.Item5
            Catch ex As Exception
                ' Both service getters are null-conditional. If there is no handler, the exception
                ' is dropped silently, and if there is no localization service, Nothing is passed
                ' as the message.
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData,
                                                                 ex, "LoadContactLinksAsync")
            Finally
                ' Decrementing in Finally keeps the counter balanced whether the load succeeds or
                ' fails.
                Me.BusyOperations -= 1
            End Try
        End Function

#End Region ' Load Data

    End Class
End Namespace
