' Groups the six repositories used to work with bookings. ICashbookUnitOfWork inherits it, so
' anything taking this interface also accepts a full cashbook unit of work.
Imports Models.Common

Namespace Cashbook
    Public Interface IBookingsUnitOfWork
        ReadOnly Property BookingAccounts As IBookingAccountsRepository
        ReadOnly Property Bookings As IBookingsRepository
        ReadOnly Property Categories As ICategoriesRepository
        ReadOnly Property LorvatorAccounts As ILorvatorAccountsRepository
        ReadOnly Property Groups As IGroupsRepository
        ReadOnly Property MoneyAccounts As IMoneyAccountsRepository
    End Interface
End Namespace
