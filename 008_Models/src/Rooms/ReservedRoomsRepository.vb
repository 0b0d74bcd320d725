' Reads reserved rooms in a time range; the business filter is optional and defaults to Nothing.
Namespace Rooms

    Public Interface IReservedRoomsDataComponent
        ReadOnly Property ReservedRooms As IReservedRoomsRepository
    End Interface
    Public Interface IReservedRoomsRepository
        Function GetReservedRooms(from As Date, until As Date, Optional businessIds As IEnumerable(Of Guid) = Nothing) As IList(Of ReservedRoom)
    End Interface
End Namespace
