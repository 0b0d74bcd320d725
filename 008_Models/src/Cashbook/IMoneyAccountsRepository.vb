Imports Models.Repositories

Namespace Cashbook
    ''' <summary>
    ''' Shares its name with Assignment.IMoneyAccountsRepository, which is read-only and filters by
    ''' day and visibility.
    ''' </summary>
    Public Interface IMoneyAccountsRepository
        Sub Add(ByVal account As MoneyAccount)
        Sub Delete(ByVal account As MoneyAccount)
        Sub MarkAsChanged(ByVal account As MoneyAccount)
        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()

        Function GetAccounts(ByVal query As IQuery(Of MoneyAccount)) As IEnumerable(Of MoneyAccount)
    End Interface
End Namespace
