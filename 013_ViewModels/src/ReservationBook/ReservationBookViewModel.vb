' Shows the reservations of a date range, filtered by the chosen rooms, and loads the selected
' reservation's details into the edit, task and reminding view models. Initialize loads the edit
' metadata, then the room filter, then the current week's reservations. LoadReservationsAsync
' fills the unfiltered list, and ApplyFilter rebuilds Reservations from it. Assigning Reservations
' restores the selection by id, and every selection change starts a detail load. The three child
' view models report back through SaveChanges, and edits from the edit view model are copied into
' the list item by ReservationItemChanged.
Imports System.ComponentModel
Imports System.IO
Imports ExtensionMethods
Imports HumanResourcesEnums.DataConstants
Imports Models.Employees
Imports Models.Extensions
Imports Models.ReservationBook
Imports Models.Rooms
Imports Models.Tasks
Imports ViewModels.Rooms
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.TaskManagement

Namespace ReservationBook

    ''' <summary>
    ''' The constructor registers this class as the listener of all three child view models, so
    ''' their auto-save requests arrive at SaveChanges.
    ''' </summary>
    Public Class ReservationBookViewModel
        Inherits AutoSaveViewModelBase
        Implements IAutoSaveListener

        Private _editReservationViewModel As EditReservationViewModel
        ''' <summary>
        ''' The view model to edit the reservation data (also the disposit)
        ''' </summary>
        Public ReadOnly Property EditReservationViewModel As EditReservationViewModel
            Get
                Return _editReservationViewModel
            End Get
        End Property

        Private _taskListViewModel As TaskListViewModel
        ''' <summary>
        ''' The task list view model to show the tasks related to the reservation book
        ''' </summary>
        ''' <returns>taskListViewModel</returns>
        Public ReadOnly Property TaskListViewModel As TaskListViewModel
            Get
                Return _taskListViewModel
            End Get
        End Property

        Private _Remindings As ViewModels.Remindings.LinkedRemindingsViewModel
        ''' <summary>
        ''' The viewmodel to show remindings related to a reservation
        ''' </summary>
        Public ReadOnly Property Remindings As ViewModels.Remindings.LinkedRemindingsViewModel
            Get
                Return _Remindings
            End Get
        End Property

        ''' <summary>
        ''' Only the repository is required. Services and commands are optional, so every use of
        ''' them is guarded by a null check or CanCreateReservation.
        ''' </summary>
        Private _repository As IReservationBookUnitOfWork
        Private _services As IServicesFactory
        Private _commands As ISolrotroCommandFactory

        ''' <summary>
        ''' Saves the pending changes
        ''' </summary>
        Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
            ' Hands the request on to the base class save routine, so a save started by any child
            ' view model goes through the same path.
            OnSaveChanges()
        End Sub

        ''' <summary>
        ''' _allReservations keeps the last loaded, unfiltered range. _reservations is the filtered
        ''' view and is replaced as a whole by ApplyFilter, not changed item by item.
        ''' </summary>
        Private _allReservations As New List(Of Reservation)
        Private _reservations As New ItemObservableCollection(Of Reservation)(Me, NameOf(Reservations))

        ''' <summary>
        ''' All reservations for the choosen week filtered by preset for rooms and employmend default business
        ''' </summary>
        Public Property Reservations As ItemObservableCollection(Of Reservation)
            Get
                Return _reservations
            End Get
            Set(value As ItemObservableCollection(Of Reservation))
                If Equals(_reservations, value) Then Return
                ' Keeps the id rather than the object, because a reload creates new reservation
                ' objects that must still be matched.
                Dim idCurrentSelectedReservation = _selectedReservation?.Id
                _reservations = value
                OnPropertyChanged(NameOf(Reservations))
                ' If a reservation was selected but its id is no longer in the new list, the
                ' result is Nothing, not the first item. The first item is used only when nothing
                ' was selected before.
                SelectedReservation = If(idCurrentSelectedReservation.HasValue, _reservations.FirstOrDefault(Function(s) s.Id = idCurrentSelectedReservation), _reservations.FirstOrDefault())
            End Set
        End Property


        Private _selectedReservation As Reservation
        ''' <summary>
        ''' The selected reservation
        ''' </summary>
        Public Property SelectedReservation As Reservation
            Get
                Return _selectedReservation
            End Get
            Set(value As Reservation)
                If Equals(_selectedReservation, value) Then Return
                _selectedReservation = value
                OnPropertyChanged(NameOf(SelectedReservation))
                OnPropertyChanged(NameOf(IsReservationSelected))
                OnFocusItemChanged(NameOf(Reservations), _selectedReservation)
                ' Starts without awaiting, so the setter returns before the edit, task and
                ' reminding data have loaded.
                TryLoadReservationDataAsync(value)
            End Set
        End Property

        Public ReadOnly Property IsReservationSelected As Boolean
            Get
                Return _selectedReservation IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Runs when the edit view model raises ListContentChanged. It copies the edited data into
        ''' the list's selected item and refreshes the list. Either guard stops it when there is
        ''' nothing to copy to or from.
        ''' </summary>
        Private Sub ReservationItemChanged(sender As Object, idendifier As String)
            If Not IsReservationSelected Then Return
            If Not (_editReservationViewModel?.IsReservationSelected).GetValueOrDefault() Then Return
            _selectedReservation.Update(_editReservationViewModel.SelectedReservation)
            OnListContentChanged(NameOf(Reservations))
        End Sub

        ''' <summary>
        ''' True by default, so at start only rooms of the user's default business are listed.
        ''' </summary>
        Private _filterEmploymentDefaultBusinessRooms As Boolean = True
        Public Property FilterEmploymentDefaultBusinessRooms As Boolean
            Get
                Return _filterEmploymentDefaultBusinessRooms
            End Get
            Set(value As Boolean)
                If _filterEmploymentDefaultBusinessRooms = value Then Return
                _filterEmploymentDefaultBusinessRooms = value
                OnPropertyChanged(NameOf(FilterEmploymentDefaultBusinessRooms))
                ' Rebuilds the room list from scratch, so any earlier room selection is lost and
                ' every room is selected again.
                TryLoadFilter()
            End Set
        End Property

        Private _rooms As New SelectableCollection(Of Room)
        Public Property Rooms As SelectableCollection(Of Room)
            Get
                Return _rooms
            End Get
            Set(value As SelectableCollection(Of Room))
                If Equals(_rooms, value) Then Return
                _rooms = value
                OnPropertyChanged(NameOf(Rooms))
            End Set
        End Property

        Private Sub ApplyFilter()
            ' Goes through the Reservations setter, so the selection is restored by id after every
            ' filter change.
            Reservations = New ItemObservableCollection(Of Reservation)(_allReservations.Where(GetFilterQuery()), Me, NameOf(Reservations))
        End Sub

        ''' <summary>
        ''' Marks the reservation as changed in the unit of work and saves at once. The edit view
        ''' model is then refreshed so it does not keep showing stale values.
        ''' </summary>
        Public Sub ChangeReservation(reservation As Reservation)
            If reservation Is Nothing Then Return
            _repository.ReservationBook.MarkAsChanged(reservation)
            HasChanges = True
            OnSaveChanges()
            ' Only the edit view model's reservation of the same id takes the passed data.
            If Not (EditReservationViewModel.SelectedReservation?.Id = reservation.Id).GetValueOrDefault() Then Return
            EditReservationViewModel.SelectedReservation.UpdateFromReservation(reservation)
            EditReservationViewModel.OnReservationPropertiesChanged()
        End Sub

        Private Sub FilterChanged(sender As Object)
            ApplyFilter()
        End Sub

        Private Function GetFilterQuery() As Func(Of Reservation, Boolean)
            ' Takes the ids of the rooms that are selected at the moment the filter is applied.
            Dim selectedIds = _rooms.GetSelectedItems.Select(Function(s) s.Id)
            ' Reservations that are not room reservations always pass. For example, with room A
            ' selected and room B not, a reservation of B is hidden, a room reservation without a
            ' RoomId is hidden, and a reservation of another type is shown.
            Return Function(s) s.Typ <> ReservationTyp.Room OrElse (s.RoomId.HasValue AndAlso selectedIds.Contains(s.RoomId.Value))
        End Function

        Private Function GetRooms() As IEnumerable(Of Selectable(Of Room))
            Dim employmentData = _services?.GetEnvironmentProvider?.GetUserEmploymentData()
            ' When the filter is off or no employment data is available, an empty id list is
            ' passed to GetBusinessRooms.
            Dim queryBusinessIds As IEnumerable(Of Guid) = If(employmentData IsNot Nothing AndAlso _filterEmploymentDefaultBusinessRooms, {employmentData.DefaultBusiness}, New Guid() {})
            Dim rooms = _repository.RoomsList.GetBusinessRooms(queryBusinessIds)
            ' Every room starts selected and the rooms are ordered by SortId, so the first filter
            ' shows all loaded rooms.
            Return rooms.Select(Function(room) New Selectable(Of Room) With {.IsSelected = True, .SelectableObject = room}).OrderBy(Function(s) s.SelectableObject.SortId)
        End Function

        Public ReadOnly Property CanCreateReservation As Boolean
            Get
                ' True only when a command factory was given and it returns a reservations
                ' command.
                Return _commands?.GetReservationsCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Deletes through the unit of work, removes the reservation from both lists, moves the
        ''' selection to the first remaining item and then saves.
        ''' </summary>
        Public Sub RemoveSelectedReservation()
            If Not IsReservationSelected Then Return
            _repository.ReservationBook.Delete(_selectedReservation)
            ' Removes the reservation from the full list too, so a later filter change does not
            ' show it again.
            _allReservations.Remove(_selectedReservation)
            _reservations.Remove(_selectedReservation)
            SelectedReservation = _reservations.FirstOrDefault()
            OnSaveChanges()
        End Sub

        Public Async Function CreateTask() As Task
            ' Tasks can be linked only to room reservations. For any other type, nothing is
            ' created.
            If Not IsReservationSelected OrElse _selectedReservation.Typ <> ReservationTyp.Room Then Return
            ' Links the new task to the selected reservation through its id.
            Dim taskData = New NewTaskData() With {.RoomReservationUID = _selectedReservation.Id}
            Await _taskListViewModel.CreateTaskAsync(taskData)
        End Function

        Public Sub New(repository As IReservationBookUnitOfWork, viewmodelsFactory As IReservationBookViewModelsFactory, Optional services As IServicesFactory = Nothing, Optional commands As ISolrotroCommandFactory = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            _repository = repository
            _services = services
            _commands = commands
            ' Each child view model is taken from the factory and registered with this instance as
            ' its auto-save listener.
            _editReservationViewModel = viewmodelsFactory.GetEditReservationViewModel()
            _editReservationViewModel.AddListener(Me)
            ' Lets edits made in the edit view model show up in the reservation list.
            AddHandler _editReservationViewModel.ListContentChanged, AddressOf ReservationItemChanged
            _taskListViewModel = viewmodelsFactory.GetTaskListViewModel()
            _taskListViewModel.AddListener(Me)
            _Remindings = viewmodelsFactory.GetLinkedRemindingsViewModel()
            Remindings.AddListener(Me)
        End Sub

        ''' <summary>
        ''' The loading notification is ended in Finally, so it also ends when a step throws. Rooms
        ''' are loaded before reservations, so the first filter over real data uses the loaded
        ''' rooms.
        ''' </summary>
        Public Async Function Initialize() As Task
            Try
                _services?.GetLoadingNotificationService()?.StartLoading(Me, Nothing)
                Await _editReservationViewModel?.LoadMetadataAsync()
                Await LoadFilter()
                Await LoadReservationsAsync(GetFirstDayOfWeek(Date.Today), GetLastDayOfWeek(Date.Today))
            Finally
                _services?.GetLoadingNotificationService()?.EndLoading(Me)
            End Try
        End Function

        ''' <summary>
        ''' The last requested range, reused by ReloadReservationsAsync.
        ''' </summary>
        Private _startDate As Date = Date.Today
        Private _endDate As Date = Date.Today
        Public Async Function LoadReservationsAsync(startDate As Date, endDate As Date) As Task
            Try
                ' BusyOperations is a counter and is lowered in Finally, so it stays balanced when
                ' loading fails.
                BusyOperations += 1
                _startDate = startDate
                _endDate = endDate
                ' Runs the repository query on a worker thread and drops reservations that end
                ' before they start. For example, StartDate 10.05 with EndDate 09.05 is left out.
                ' If the query throws, the previous list and view stay as they were.
                _allReservations = Await Task.Factory.StartNew(Function() _repository.ReservationBook.GetReservations(startDate, endDate).
                                                                 Where(Function(s) s.EndDate >= s.StartDate).ToList())
                ApplyFilter()
            Catch ex As Exception
                ' Load errors are passed to the exception handler with a localized message and are
                ' not rethrown to the caller.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingReservations, ex, NameOf(LoadReservationsAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function ReloadReservationsAsync() As Task
            Await LoadReservationsAsync(_startDate, _endDate)
        End Function

        ''' <summary>
        ''' An Async Sub, so the SelectedReservation setter can start it. The caller cannot await it
        ''' or catch its errors.
        ''' </summary>
        Private Async Sub TryLoadReservationDataAsync(reservation As Reservation)
            ' The edit view model edits room reservations only: for any other it is cleared, so it
            ' no longer holds the previously loaded room reservation.
            If reservation Is Nothing OrElse reservation.Typ <> ReservationTyp.Room Then
                _editReservationViewModel.SelectedReservation = Nothing
                Return
            End If
            Await TryLoadRoomReservationAsync(reservation.Id)

        End Sub

        ''' <summary>
        ''' Loads the edit data, tasks and remindings for the same id one after another.
        ''' </summary>
        Private Async Function TryLoadRoomReservationAsync(id As Guid) As Task
            Await _editReservationViewModel?.LoadReservationAsync(id)
            Await _taskListViewModel.LoadTasks(TaskListViewModel.TaskLinkTyp.RoomReservation, id)
            Await Remindings.LoadRemindingsAsync(HumanResourcesEnums.NotificationLinkTyp.ReservationBook, id)
        End Function

        Private Async Function LoadFilter() As Task
            Try
                ' Detaches the handler from the old room collection before it is replaced, so only
                ' the new collection triggers filtering.
                RemoveHandler _rooms.IsSelectedChanged, AddressOf FilterChanged
                BusyOperations += 1
                ' Builds the room list on a worker thread.
                Dim vars = Await Task.Factory.StartNew(Function() Tuple.Create(GetRooms()))
                Rooms = New SelectableCollection(Of Room)(vars.Item1)
                AddHandler _rooms.IsSelectedChanged, AddressOf FilterChanged
                ' Filters again with the new room selection. During Initialize the reservation
                ' list is still empty at this point.
                ApplyFilter()
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingFilters, ex, NameOf(LoadFilter))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' A new id is created first, so the reservation made by the command can be found again
        ''' after the reload.
        ''' </summary>
        Public Async Function CreateReservationAsync(Optional from As Date? = Nothing, Optional until As Date? = Nothing) As Task
            If Not CanCreateReservation Then Return
            Dim resId = Guid.NewGuid()
            Dim preset As New RoomReservationPresets With {.Id = resId, .From = from, .Until = until}
            ' When the command returns False, no reload is done and the selection is left
            ' unchanged.
            If Not _commands.GetReservationsCommand().CreateReservation(preset) Then Return
            Await ReloadReservationsAsync()
            ' If the new reservation is hidden by the room filter, the selection becomes Nothing.
            SelectedReservation = _reservations.FirstOrDefault(Function(s) s.Id = resId)
        End Function

        ''' <summary>
        ''' An Async Sub wrapper, so the FilterEmploymentDefaultBusinessRooms setter can start a
        ''' filter reload without awaiting it.
        ''' </summary>
        Private Async Sub TryLoadFilter()
            Await LoadFilter()
        End Sub

    End Class


End Namespace
