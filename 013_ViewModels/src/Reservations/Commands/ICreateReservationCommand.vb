' Declares creating a reservation from ReservationCreationData, with a Boolean outcome.
Imports Models.Reservations

Namespace Reservations.Commands
Public Interface ICreateReservationCommand

    Function CreateReservation(data As ReservationCreationData) As Boolean

End Interface
End Namespace
