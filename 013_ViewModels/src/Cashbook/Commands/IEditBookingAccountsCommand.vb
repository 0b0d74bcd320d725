' Opens editing of the booking accounts and reports the outcome as a Boolean.
Namespace Cashbook.Commands
    Public Interface IEditBookingAccountsCommand

        Function EditBookingAccounts() As Boolean

    End Interface
End Namespace
