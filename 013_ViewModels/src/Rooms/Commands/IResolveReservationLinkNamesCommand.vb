' Turns reservation presets into a ReservationLinkNames result.
Imports Models.Rooms
Namespace Rooms.Commands
    Public Interface IResolveReservationLinkNamesCommand
        Function GetLinkNames(presets As RoomReservationPresets) As ReservationLinkNames
    End Interface
End Namespace
