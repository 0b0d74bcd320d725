Imports Models.Rooms
Imports ViewModels.Services

Namespace Rooms
''' <summary>
''' Edits room reservations: the selected reservation and the rooms to choose from. A reservation is
''' invalid while it ends before it starts or another reservation of its room overlaps it,
''' preparation and post-processing included; ends that only touch do not overlap.
''' </summary>
Public Class EditReservationViewModel
    Inherits AutoSaveViewModelBase
    Implements INotifyList

    ''' <summary>
    ''' Loads the rooms and reservations, registers changed reservations and answers the overlap
    ''' queries that IsValid makes.
    ''' </summary>
    Private ReadOnly _roomsUnitOfWork As IRoomsUnitOfWork
    ''' <summary>
    ''' Holds the ids of reservations found invalid by CheckReservation. Being a set, adding the
    ''' same id twice keeps one entry. An id leaves only when its reservation is checked again and
    ''' passes.
    ''' </summary>
    Private ReadOnly _invalidReservations As New HashSet(Of Guid)

    ''' <summary>
    ''' Raised by the SelectedReservation setter with the new value, which may be Nothing.
    ''' </summary>
    Public Event SelectedReservationChanged(reservation As RoomReservation)
    ''' <summary>
    ''' Raised by OnReservationPropertiesChanged with the identifier NameOf(RoomReservation), so a
    ''' list of reservations can refresh.
    ''' </summary>
    Public Event ListContentChanged(sender As Object, ListIdentifier As String) Implements INotifyList.ListContentChanged
    Public Event FocusItemChanged(sender As Object, ListIdentifier As String, item As Object) Implements INotifyList.FocusItemChanged

    Public Sub New(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory)
        _roomsUnitOfWork = repository
        SetServices(services)
    End Sub

    ''' <summary>
    ''' Stays an empty list until LoadMetadataAsync has run.
    ''' </summary>
    Private _rooms As IList(Of Room) = New List(Of Room)
    Public ReadOnly Property Rooms As IList(Of Room)
        Get
            Return _rooms
        End Get
    End Property

    Private _selectedReservation As RoomReservation
    Public Property SelectedReservation As RoomReservation
        Get
            Return _selectedReservation
        End Get
        Set(value As RoomReservation)
            ' The shared Equals treats two Nothing values as equal. Setting the same reservation
            ' again raises nothing and skips the check.
            If Equals(_selectedReservation, value) Then Return
            _selectedReservation = value
            OnPropertyChanged()
            OnPropertyChanged(NameOf(IsReservationSelected))
            ' Listeners get the new selection before CheckReservation has updated
            ' HasInvalidReservations.
            RaiseEvent SelectedReservationChanged(value)
            ' For Nothing, the check is skipped and the set keeps the ids it already holds.
            CheckReservation(value)
        End Set
    End Property

    Public ReadOnly Property IsReservationSelected As Boolean
        Get
            Return _selectedReservation IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property HasInvalidReservations As Boolean
        Get
            ' Counts every reservation that was checked and found invalid, not only the selected
            ' one.
            Return _invalidReservations.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Loads the rooms of every business.
    ''' </summary>
    Public Async Function LoadMetadataAsync() As Task
        Try
            BusyOperations += 1
            ' An empty Guid array is passed as the business filter. The rooms are sorted by SortId
            ' on the worker thread.
            _rooms = Await Task.Factory.StartNew(Function() _roomsUnitOfWork.Rooms.GetBusinessRooms(New Guid() {}).OrderBy(Function(x) x.SortId).ToList())
            OnPropertyChanged(NameOf(Rooms))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Async Function LoadReservationAsync(id As Guid) As Task
        Try
            BusyOperations += 1
            ' The assignment goes through the setter, so the event and the validity check run
            ' after the await. The overlap query in IsValid runs synchronously on the calling
            ' thread.
            SelectedReservation = Await Task.Factory.StartNew(Function() _roomsUnitOfWork.RoomReservations.GetReservation(id))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    ''' <summary>
    ''' Called after the selected reservation was changed from outside, such as in the reservation
    ''' book: shows, checks and saves it.
    ''' </summary>
    Public Sub OnReservationPropertiesChanged()
        If _selectedReservation Is Nothing Then Return
        ' Raised with the same instance, so bound views reread the reservation's fields.
        OnPropertyChanged(NameOf(SelectedReservation))
        RaiseEvent ListContentChanged(Me, NameOf(RoomReservation))
        CheckReservation(_selectedReservation)
        ' The reservation is registered as changed before HasChanges is set and OnSaveChanges is
        ' called.
        _roomsUnitOfWork.RoomReservations.MarkAsChanged(_selectedReservation)
        HasChanges = True
        OnSaveChanges()
    End Sub

    Private Sub CheckReservation(reservation As RoomReservation)
        If reservation Is Nothing Then Return
        ' The old state is kept so the flag's change is raised only when it flips. Example: one
        ' invalid id that is now valid leaves 0 ids and raises the change. A second invalid id
        ' added to one already present raises nothing.
        Dim wasInvalid = HasInvalidReservations
        If IsValid(reservation) Then _invalidReservations.Remove(reservation.Id) Else _invalidReservations.Add(reservation.Id)
        If wasInvalid <> HasInvalidReservations Then OnPropertyChanged(NameOf(HasInvalidReservations))
    End Sub

    Private Function IsValid(reservation As RoomReservation) As Boolean
        ' This is decided without a query. Equal From and Until pass this test.
        If reservation.Until < reservation.From Then Return False
        ' Preparation widens the start and post-processing widens the end. Example: From 10:00
        ' with PreparationFrom 09:30 gives a start of 09:30. Nothing falls back to From or Until.
        Dim start = If(reservation.PreparationFrom, reservation.From)
        Dim [end] = If(reservation.PostProcessingUntil, reservation.Until)
        ' The query is narrowed to the room and window, and Any then tests the room and the
        ' overlap again. The reservation's own id is excluded so its stored copy does not conflict
        ' with itself. Example: this reservation spans 09:30–12:00 and another 11:00–13:00; 11:00
        ' < 12:00 and 13:00 > 09:30, so this one is invalid.
        Return Not _roomsUnitOfWork.RoomReservations.GetRoomReservations({reservation.RoomId}, start, [end]).
            Any(Function(other) other.Id <> reservation.Id AndAlso other.RoomId = reservation.RoomId AndAlso
                                If(other.PreparationFrom, other.From) < [end] AndAlso If(other.PostProcessingUntil, other.Until) > start)
    End Function

End Class
End Namespace
