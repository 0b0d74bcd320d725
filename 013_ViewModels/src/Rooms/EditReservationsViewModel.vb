Imports Models
Imports Models.Rooms
Imports Models.Rooms.Tables
Imports Models.Rooms.Views
Imports Models.TaskManagement
Imports ViewModels.Rooms
Imports ViewModels.Rooms.Commands
Imports ViewModels.Services
Imports ViewModels.TaskManagement
Imports System.Threading.Tasks
Imports ViewModels.Rooms.Lists

Namespace Rooms

    ''' <summary>
    ''' View-model for editing a reservation
    ''' </summary>
    Public Class EditReservationsViewModel
        Inherits EditReservationViewModel
        Implements IAutoSaveListener

        ''' <summary>
        ''' These three child view models are created once in the constructor from the view-model
        ''' factory and never reassigned.
        ''' </summary>
        Private _TasksViewModel As FlatTaskViewModel
        Private _TaskListViewModel As ReservationTasksViewModel
        Private _SeatingPlans As ReservationSeatingPlansViewModel

        ''' <summary>
        ''' Children registered through AddListener call this when they need their edits persisted.
        ''' It routes to the base save logic.
        ''' </summary>
        Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
            OnSaveChanges()
        End Sub

        Public ReadOnly Property TasksViewModel As FlatTaskViewModel
            Get
                Return _TasksViewModel
            End Get
        End Property

        Public ReadOnly Property TaskListViewModel As ReservationTasksViewModel
            Get
                Return _TaskListViewModel
            End Get
        End Property

        Public ReadOnly Property SeatingPlans As ReservationSeatingPlansViewModel
            Get
                Return _SeatingPlans
            End Get
        End Property

#Region "Construction"
        Public Sub New(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory, viewmodels As IRoomsModuleViewmodelsFactory)
            MyBase.New(repository, services, commands)

            ' The base constructor receives the same objects, but these fields are this class's
            ' own copies used by its load, create and delete methods.
            Me._services = services
            Me._repository = repository
            Me._commands = commands
            _TasksViewModel = viewmodels.GetTaskViewodel(False, Nothing)
            Me.TasksViewModel.AddListener(Me)

            ' A function is passed instead of a value, so the child reads the current
            ' SelectedReservation each time it runs rather than the one present at construction.
            _TaskListViewModel = viewmodels.GetReservationTasksViewModel(Function() SelectedReservation)
            Me.TaskListViewModel.AddListener(Me)
            _SeatingPlans = viewmodels.GetReservationSeatingPlansViewModel(Function() SelectedReservation)
            Me.SeatingPlans.AddListener(Me)

            ' Wires the data flow. A change of reservation updates both the task list and the
            ' seating plans, and a task picked in the task list is forwarded to the task detail
            ' view model.
            AddHandler SelectedReservationChanged, AddressOf TaskListViewModel.HandleSelectedReservationChanged
            AddHandler TaskListViewModel.SelectedTaskChanged, Sub(task) TasksViewModel.HandleSelectedTaskChanged(task, Nothing)
            AddHandler SelectedReservationChanged, AddressOf SeatingPlans.HandleSelectedReservationChanged
        End Sub

#End Region ' Construction

#Region "Properties"
        Public Property Reservations As ItemObservableCollection(Of RoomReservation)
            Get
                Return _reservations
            End Get
            Set(value As ItemObservableCollection(Of RoomReservation))
                ' Assigning a different collection resets the selection to its first reservation,
                ' or to Nothing if it is empty.
                If Equals(_reservations, value) = False Then
                    _reservations = value
                    OnPropertyChanged(NameOf(Reservations))
                    SelectedReservation = _reservations.FirstOrDefault
                End If
            End Set
        End Property
#End Region ' Properties

#Region "Managed Properties"
        Public Event RoomReservationChanged(sender As Object, reservation As RoomReservation)
#End Region ' Managed Properties

#Region "Methods"
        ''' <summary>
        ''' Does nothing until LoadReservationsAsync has recorded a link, since a new reservation
        ''' needs the link presets to belong somewhere. The new item is added, selected, saved, and
        ''' then announced.
        ''' </summary>
        Public Sub CreateReservationAsync(presets As RoomReservationPresets)
            If _hasLink Then
                Dim newReservation As RoomReservation = _commands.GetReservationCommand()?.GetNewReservation(presets)
                _reservations.Add(newReservation)
                SelectedReservation = newReservation

                OnSaveChanges()
                OnPropertyChanged(NameOf(SelectedReservation))
                RaiseEvent RoomReservationChanged(Me, SelectedReservation)
            End If
        End Sub

        ''' <summary>
        ''' The reservation is deleted from the repository and from the local list. Selection then
        ''' falls back to the first remaining reservation, or Nothing, and that value is what
        ''' RoomReservationChanged carries.
        ''' </summary>
        Public Sub DeleteReservation()
            If IsReservationSelected Then
                _repository.RoomReservations.Delete(SelectedReservation)
                _reservations.Remove(SelectedReservation)
                SelectedReservation = _reservations.FirstOrDefault

                OnSaveChanges()
                RaiseEvent RoomReservationChanged(Me, SelectedReservation)
            End If
        End Sub
#End Region ' Methods

#Region "Load"
        ''' <summary>
        ''' The link is recorded before loading. If the load throws, _hasLink stays True, and the
        ''' error goes to the exception handler with a localized message instead of propagating to
        ''' the caller.
        ''' </summary>
        Public Async Function LoadReservationsAsync(linkTyp As RoomReservationLinkTyp, linkId As Guid) As Threading.Tasks.Task
            Try
                _linkTyp = linkTyp
                _linkId = linkId
                _hasLink = True


                Await LoadRoomReservations(linkTyp, linkId)

            Catch e As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingReservations, e, NameOf(LoadReservationsAsync))
            End Try
        End Function

        Private Async Function LoadRoomReservations(linkTyp As RoomReservationLinkTyp, linkId As Guid) As Task
            ' The repository query runs on a background task. Only the Meeting link type has a
            ' query, and any other type yields an empty array.
            Dim loadedReservations = Await Task.Factory.StartNew(Function()
                                                                     Select Case linkTyp
                                                                         Case RoomReservationLinkTyp.Meeting
                                                                             Return _repository.RoomReservations.GetMeetingReservations(linkId)
                                                                         Case Else
                                                                             Return New RoomReservation() {}
                                                                     End Select
                                                                 End Function)
            ' Assigning through the property rather than the field raises PropertyChanged and
            ' selects the first loaded reservation.
            Me.Reservations = New ItemObservableCollection(Of RoomReservation)(loadedReservations, Me, NameOf(RoomReservation))
        End Function

        Private _linkTyp As RoomReservationLinkTyp
        Private _linkId As Guid

        ''' <summary>
        ''' Set only by LoadReservationsAsync and never cleared. It gates CreateReservationAsync.
        ''' </summary>
        Private _hasLink As Boolean

        ''' <summary>
        ''' Starts as an empty collection, so Add and Remove work even before any load.
        ''' </summary>
        Private _reservations As New ItemObservableCollection(Of RoomReservation)(Me, NameOf(RoomReservation))
        Private _services As IServicesFactory
        Private _repository As IRoomsUnitOfWork
        Private _commands As IRoomsModuleCommandFactory

#End Region ' Load
    End Class

End Namespace
