' Exposes the rooms repository to code that needs room data.
Namespace Rooms
    Public Interface IRoomsDataComponent
        ReadOnly Property Rooms As IRoomsRepository
    End Interface
End Namespace
