' Edits one cashbook booking by id; the second overload also takes an ICashbookUnitOfWork, so the
' caller can supply the repository that the edit works against.
Imports Models.Cashbook

Namespace Cashbook.Commands
    Public Interface IEditBookingCommand

        Function EditBooking(bookingId As Guid) As Boolean
        Function EditBooking(repository As ICashbookUnitOfWork, bookingId As Guid) As Boolean

    End Interface
End Namespace
