' Builds the task, reservation-task and reservation-seating-plan view models used by the rooms
' module.
Namespace Rooms
    Public Interface IRoomsModuleViewmodelsFactory
        Function GetTaskViewodel(Optional useCommandLateSave As Boolean = False, Optional dataComponents As Models.TaskManagement.IFlatTaskDataComponentSystem = Nothing) As TaskManagement.FlatTaskViewModel
        ''' <summary>
        ''' Takes a Func instead of a reservation, so the selected reservation is read each time the
        ''' function is called rather than fixed at creation.
        ''' </summary>
        Function GetReservationTasksViewModel(getSelected As Func(Of Models.Rooms.RoomReservation)) As ReservationTasksViewModel
        Function GetReservationSeatingPlansViewModel(getSelected As Func(Of Models.Rooms.RoomReservation)) As ReservationSeatingPlansViewModel


    End Interface
End Namespace
