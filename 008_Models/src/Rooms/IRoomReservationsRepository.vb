' Declares staging and reads of room reservations, looked up by id, by the customer contact, event
' or meeting they belong to, or by rooms over a time range.
Imports System.Linq.Expressions

Namespace Rooms
    Public Interface IRoomReservationsDataComponent
        ReadOnly Property RoomReservations As IRoomReservationsRepository
    End Interface

    Public Interface IRoomReservationsRepository
        Sub Add(reservation As RoomReservation)
        Sub Delete(reservation As RoomReservation)
        Sub MarkAsChanged(reservation As RoomReservation)
        Sub ClearChanges()

        Function GetReservation(id As Guid) As RoomReservation

        Function GetCustomerContactReservations(contactId As Guid) As IList(Of RoomReservation)
        Function GetEventReservations(eventId As Guid) As IList(Of RoomReservation)
        Function GetMeetingReservations(meetingId As Guid) As IList(Of RoomReservation)

        ''' <summary>
        ''' Reads the reservations of several rooms within one from-until range in a single call.
        ''' </summary>
        Function GetRoomReservations(roomIds As IEnumerable(Of Guid), from As Date, until As Date) As IList(Of RoomReservation)
    End Interface
End Namespace
