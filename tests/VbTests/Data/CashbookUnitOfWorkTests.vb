Imports Models.Cashbook
Imports Models.Repositories
Imports Repositories.Cashbook
Imports Xunit

Namespace DataTests
    ''' <summary>Money accounts through 012's cashbook unit of work on MariaDB.</summary>
    Public Class CashbookUnitOfWorkTests
        <Fact>
        Public Sub MoneyAccountIsSavedEditedAndRemovedThroughTheCashbook()
            ' A fresh business id, so the query below matches only the account added here.
            Dim businessId = Guid.NewGuid()
            ' One query, reused for every lookup in this test.
            Dim ofBusiness As New Query(Of MoneyAccount)(Function(x) x.BusinessUID = businessId)
            Dim cashbook As New CashbookUnitOfWork(Contexts.ContextFactory)
            ' Added through the unit of work's MoneyAccounts and written by its own SaveChanges.
            cashbook.MoneyAccounts.Add(New MoneyAccount With {.AccountUID = Guid.NewGuid(), .BusinessUID = businessId, .Name = "Hauptkasse", .Shortname = "HK", .AccountNumber = 1000, .WarningThreshold = 50})
            cashbook.SaveChanges()

            ' A second unit of work reads the account back from the database.
            Dim again As New CashbookUnitOfWork(Contexts.ContextFactory)
            Dim account = again.MoneyAccounts.GetAccounts(ofBusiness).Single()
            ' Name and number are compared together as strings in one array.
            Assert.Equal({"Hauptkasse", "1000"}, {account.Name, account.AccountNumber.ToString()})
            account.Name = "Tageskasse"
            ' MarkAsChanged comes before SaveChanges so that the rename is written.
            again.MoneyAccounts.MarkAsChanged(account)
            again.SaveChanges()
            ' A third unit of work sees the new name.
            Assert.Equal("Tageskasse", New CashbookUnitOfWork(Contexts.ContextFactory).MoneyAccounts.GetAccounts(ofBusiness).Single().Name)

            again.MoneyAccounts.Delete(account)
            ' Right after Delete, and before any save, the same unit of work already leaves the
            ' account out.
            Assert.Empty(again.MoneyAccounts.GetAccounts(ofBusiness))
            again.SaveChanges()
            ' After the save, a fresh unit of work finds no account for the business either.
            Assert.Empty(New CashbookUnitOfWork(Contexts.ContextFactory).MoneyAccounts.GetAccounts(ofBusiness))
        End Sub
    End Class
End Namespace
