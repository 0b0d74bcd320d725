' A data component that exposes only the meeting reservations repository.
Namespace MeetingManagement
    Public Interface IMeetingReservationsDataComponent

        ReadOnly Property MeetingReservations() As IMeetingReservationsRepository

    End Interface
End Namespace
