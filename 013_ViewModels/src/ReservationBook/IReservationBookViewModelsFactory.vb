' Creates four view models: the reservation book itself, a task list, reservation editing and
' linked remindings. Each type is written partly qualified against other ViewModels namespaces.
Namespace ReservationBook
Public Interface IReservationBookViewModelsFactory

    Function GetReservationBookViewModel() As ReservationBookViewModel

    Function GetTaskListViewModel() As TaskManagement.TaskListViewModel

    Function GetEditReservationViewModel() As Rooms.EditReservationViewModel

    Function GetLinkedRemindingsViewModel() As Remindings.LinkedRemindingsViewModel

End Interface
End Namespace
