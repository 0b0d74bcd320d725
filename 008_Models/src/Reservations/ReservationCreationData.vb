' Start and end dates plus optional resource and meeting identifiers for a reservation.
Namespace Reservations
    Public Class ReservationCreationData
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property ResourceUID As Guid?
        Public Property MeetingUID As Guid?
    End Class
End Namespace
