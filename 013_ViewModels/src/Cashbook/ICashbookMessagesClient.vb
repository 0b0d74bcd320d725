' Messaging client that raises events when the employment selection or the booking accounts
' change, can send the booking-accounts notice itself, and must be disposed.
Namespace Cashbook
    Public Interface ICashbookMessagesClient
        Inherits IDisposable

        Event SelectedEmploymentChanged(employmentId As Guid)

        Event BookingAccountsChanged()

        Sub SendBookingAccountsChanged()

    End Interface
End Namespace
