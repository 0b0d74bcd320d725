Imports Models.Events
Imports Models.Common
Imports Models.TaskManagement
Imports Models.MeetingManagement

Namespace Rooms
    ''' <summary>
    ''' Inherits both IRepository and IFlatTaskUnitOfWork. Its room repositories are the same types
    ''' that the separate data components expose.
    ''' </summary>
    Public Interface IRoomsUnitOfWork
        Inherits IRepository
        Inherits IFlatTaskUnitOfWork

        ''' <summary>
        ''' Every property is read-only, so callers can get each repository from the unit of work
        ''' but cannot replace it.
        ''' </summary>
        ReadOnly Property Categories As ICategoriesRepository
        ReadOnly Property Events As IEventsRepository
        ReadOnly Property Groups As IGroupsRepository
        ReadOnly Property Holidays As IHolidaysRepository
        ''' <summary>
        ''' ReservationSeatingPlans and SeatingPlans use separate repository interfaces, so each set
        ''' of plans is handled through its own type.
        ''' </summary>
        ReadOnly Property ReservationSeatingPlans As IReservationSeatingPlansRepository
        ReadOnly Property RoomConditions As IRoomConditionsRepository
        ''' <summary>
        ''' RoomReservations and ReservedRooms likewise use two different repository interfaces.
        ''' </summary>
        ReadOnly Property RoomReservations As IRoomReservationsRepository
        ReadOnly Property Rooms As IRoomsRepository
        ReadOnly Property SeatingPlans As ISeatingPlansRepository
        ''' <summary>
        ''' ListMeetings is the only property whose name differs from its repository type's name.
        ''' </summary>
        ReadOnly Property ListMeetings As IMeetingListRepository
        ReadOnly Property ReservedRooms As IReservedRoomsRepository
    End Interface
End Namespace
