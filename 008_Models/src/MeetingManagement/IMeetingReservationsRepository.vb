' Read-only lookup of the reservations belonging to one meeting id.
Namespace MeetingManagement
    Public Interface IMeetingReservationsRepository

        Function GetReservations(MeetingId As Guid) As IEnumerable(Of Reservation)

    End Interface
End Namespace
