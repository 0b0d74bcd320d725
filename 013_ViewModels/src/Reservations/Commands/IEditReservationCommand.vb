' Declares editing a reservation by Guid, with a Boolean outcome for the caller.
Namespace Reservations.Commands
Public Interface IEditReservationCommand

    Function EditReservation(ByVal id As Guid) As Boolean

End Interface
End Namespace
