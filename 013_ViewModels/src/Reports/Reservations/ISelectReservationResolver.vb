' Supplies the selected reservation's Guid as a nullable, so Nothing is possible.
Namespace Reports.Reservations
Public Interface ISelectReservationResolver

    ReadOnly Property ReservationId As Guid?

End Interface
End Namespace
