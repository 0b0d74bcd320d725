' Declares four reservation operations. The first two take presets and the last two take a
' reservation Guid, and each pair returns either a success flag or a RoomReservation.
Imports ViewModels.Command.Interface
Imports Models.Rooms

Namespace Rooms.Commands
    Public Interface IReservationCommand
        Function CreateReservation(presets As RoomReservationPresets) As Boolean
        Function GetNewReservation(preset As RoomReservationPresets) As RoomReservation
        Function EditReservation(id As Guid) As Boolean
        Function UpdateReservation(id As Guid) As RoomReservation
    End Interface
End Namespace
