' Reads and writes cashbook booking accounts. Add, Delete and MarkAsChanged take one account,
' alongside ClearChanges and SaveChanges. Lookups work by id, by company ids with a visibility
' level, or through an IQuery.
Namespace Cashbook
    Public Interface IBookingAccountsRepository
        Sub Add(ByVal account As BookingAccount)
        Sub Delete(ByVal account As BookingAccount)
        Sub MarkAsChanged(ByVal account As BookingAccount)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetAccount(ByVal id As Guid) As BookingAccount

        Function GetAccounts(companies As IEnumerable(Of Guid), visibility As HumanResourcesEnums.Sichtbarkeitslevel) As IList(Of BookingAccount)
        Function GetAccounts(ByVal query As Repositories.IQuery(Of BookingAccount)) As IEnumerable(Of BookingAccount)
    End Interface
End Namespace
