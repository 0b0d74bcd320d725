' Declares room selection and seating plan selection, where the seating plan is picked by the
' room's Guid.
Imports ViewModels.Command.Interface

Namespace Rooms.Commands
    Public Interface ISelectRoomCommand
        ''' <summary>
        ''' If startTime is omitted it is Nothing, so the DateTime? has no value.
        ''' </summary>
        Function SelectRoom(Optional startTime As DateTime? = Nothing) As Models.Rooms.Room
    End Interface

    Public Interface ISelectSeatingPlanCommand
        Function SelectSeatingPlan(roomId As Guid) As Models.Rooms.SeatingPlan
    End Interface
End Namespace
