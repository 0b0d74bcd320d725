Imports System.Collections.ObjectModel
Imports Models.Rooms
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace Rooms
''' <summary>
''' The tasks of the selected room reservation; selecting one reports it through
''' SelectedTaskChanged to the task editor.
''' </summary>
Public Class ReservationTasksViewModel
    Inherits AutoSaveViewModelBase

    ''' <summary>
    ''' Its TaskRepository supplies the tasks of a reservation.
    ''' </summary>
    Private ReadOnly _roomsUnitOfWork As IRoomsUnitOfWork
    ''' <summary>
    ''' Asked after a load finishes, for the reservation selected by then. If the delegate is
    ''' Nothing, the invocation gives Nothing, which never equals the loaded reservation, so no
    ''' loaded tasks are shown.
    ''' </summary>
    Private ReadOnly _getSelectedReservation As Func(Of RoomReservation)

    ''' <summary>
    ''' Raised by the SelectedTask setter, including each time Tasks is replaced.
    ''' </summary>
    Public Event SelectedTaskChanged(task As TaskData)

    Public Sub New(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory, getSelectedReservation As Func(Of RoomReservation))
        _roomsUnitOfWork = repository
        _getSelectedReservation = getSelectedReservation
        SetServices(services)
    End Sub

    ''' <summary>
    ''' Replaced as a whole rather than edited in place, so the view rebinds through the Tasks
    ''' notification.
    ''' </summary>
    Private _tasks As New ObservableCollection(Of TaskData)
    Public Property Tasks As ObservableCollection(Of TaskData)
        Get
            Return _tasks
        End Get
        Private Set(value As ObservableCollection(Of TaskData))
            _tasks = value
            OnPropertyChanged()
            ' Each replacement selects the first task. An empty collection selects Nothing, which
            ' raises SelectedTaskChanged(Nothing) if a task was selected before.
            SelectedTask = _tasks.FirstOrDefault()
        End Set
    End Property

    Private _selectedTask As TaskData
    Public Property SelectedTask As TaskData
        Get
            Return _selectedTask
        End Get
        Set(value As TaskData)
            ' The same task selected again raises nothing.
            If Equals(_selectedTask, value) Then Return
            _selectedTask = value
            OnPropertyChanged()
            RaiseEvent SelectedTaskChanged(value)
        End Set
    End Property

    ''' <summary>
    ''' Callers cannot await an Async Sub. Exceptions from the load are caught below.
    ''' </summary>
    Public Async Sub HandleSelectedReservationChanged(reservation As RoomReservation)
        ' With no reservation, the list is emptied at once without a busy count.
        If reservation Is Nothing Then
            Tasks = New ObservableCollection(Of TaskData)
            Return
        End If
        Try
            BusyOperations += 1
            ' The tasks are loaded on a worker thread, keyed by the reservation's id.
            Dim loaded = Await Task.Factory.StartNew(Function() _roomsUnitOfWork.TaskRepository.GetRoomReservationTasks(reservation.Id))
            ' A reservation selected meanwhile wins over the one this load was for.
            If Equals(_getSelectedReservation?.Invoke(), reservation) Then Tasks = New ObservableCollection(Of TaskData)(loaded)
        Catch ex As Exception
            ' On failure, Tasks keeps the previous reservation's tasks.
            HandleException(ex, Function(s) s.ErrorLoadingData)
        Finally
            BusyOperations -= 1
        End Try
    End Sub

End Class
End Namespace
