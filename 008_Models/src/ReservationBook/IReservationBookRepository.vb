' Declares the reservation book repository, read by a date range, and a unit of work pairing it
' with the rooms list.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace ReservationBook
    Public Enum ReservationTyp
        RoomReservation
        ''' <summary>
        ''' Room aliases RoomReservation at 0, and Device follows Room, so Device is 1.
        ''' </summary>
        Room = RoomReservation

        Device
    End Enum

    Public Interface IReservationBookRepository


        Sub Delete(reservation As Reservation)
        Sub MarkAsChanged(reservation As Reservation)
        Sub ClearChanges()

        Sub SaveChanges()

        Function GetReservations(startDate As Date, endDate As Date) As IList(Of Reservation)

    End Interface

    Public Interface IReservationBookUnitOfWork
        ReadOnly Property ReservationBook As IReservationBookRepository
        ReadOnly Property RoomsList As Rooms.IRoomsRepository

    End Interface
End Namespace
