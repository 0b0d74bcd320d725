Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    ''' <summary>
    ''' The cashbook's money accounts (Geldkonten). Adds, edits and deletes are kept until
    ''' SaveChanges stages them; a deleted account's row is removed.
    ''' </summary>
    Public Class MoneyAccountsRepository
        Implements IMoneyAccountsRepository

        ''' <summary>
        ''' Each public read or save opens a context from this factory and disposes it again.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Pending edits of stored accounts. The three sets hold the uncommitted state until
        ''' SaveChanges or ClearChanges empties them. Membership follows MoneyAccount's own
        ''' equality.
        ''' </summary>
        Private ReadOnly _changedAccounts As New HashSet(Of MoneyAccount)
        ''' <summary>
        ''' Keys of stored accounts to remove. Only the key is kept, since that is all that is
        ''' needed to find the row.
        ''' </summary>
        Private ReadOnly _deletedAccounts As New HashSet(Of Guid)
        ''' <summary>
        ''' Accounts that have no row yet. Their row is created from their values at save time.
        ''' </summary>
        Private ReadOnly _newAccounts As New HashSet(Of MoneyAccount)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(account As MoneyAccount) Implements IMoneyAccountsRepository.Add
            ' Nothing is ignored, and adding the same account twice keeps one entry.
            If account IsNot Nothing Then _newAccounts.Add(account)
        End Sub

        Public Sub Delete(account As MoneyAccount) Implements IMoneyAccountsRepository.Delete
            If account Is Nothing Then Return
            ' An account still pending as new is simply dropped from the new set, and nothing
            ' reaches the store. Only an account not in that set is queued for removal by its key.
            If Not _newAccounts.Remove(account) Then _deletedAccounts.Add(account.AccountUID)
            ' Any pending edit of the deleted account is discarded so it is not copied at save.
            _changedAccounts.Remove(account)
        End Sub

        Public Sub MarkAsChanged(account As MoneyAccount) Implements IMoneyAccountsRepository.MarkAsChanged
            ' Pending new accounts are skipped because their row is written from their current
            ' values anyway.
            If account IsNot Nothing AndAlso Not _newAccounts.Contains(account) Then _changedAccounts.Add(account)
        End Sub

        ''' <summary>
        ''' The accounts that match query: the stored ones, where a pending edit or delete replaces
        ''' or hides them, and the pending new ones. A Nothing query gives none.
        ''' </summary>
        Public Function GetAccounts(query As IQuery(Of MoneyAccount)) As IEnumerable(Of MoneyAccount) Implements IMoneyAccountsRepository.GetAccounts
            If query Is Nothing Then Return New MoneyAccount() {}
            ' Keys whose stored row must not be returned: the edited ones, which the pending
            ' version replaces, and the deleted ones.
            Dim hidden = New HashSet(Of Guid)(_changedAccounts.Select(Function(x) x.AccountUID).Union(_deletedAccounts))
            Dim stored As List(Of Geldkonten)
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' The whole table is read and the query is applied in memory, because the pending
                ' accounts exist only here and not in the store.
                stored = context.GeldkontenSet.ToList()
            End Using
            Dim matches = query.AsExpression().Compile()
            ' Example: stored A, B and C, with B edited as B', C deleted and D added. The stored
            ' rows give A, and the pending sets give B' and D. The query then filters A, B' and D.
            ' Deleted keys are also removed from the pending accounts.
            Return stored.Where(Function(x) Not hidden.Contains(x.GeldkontoUID)).Select(AddressOf ToAccount).
                Concat(_changedAccounts.Union(_newAccounts).Where(Function(x) Not _deletedAccounts.Contains(x.AccountUID))).
                Where(matches).ToList()
        End Function

        Public Sub ClearChanges() Implements IMoneyAccountsRepository.ClearChanges
            _changedAccounts.Clear()
            _deletedAccounts.Clear()
            _newAccounts.Clear()
        End Sub

        ''' <summary>
        ''' Stages the pending changes in one new context and saves them in one call. ClearChanges
        ''' runs only after that save succeeds, so a failing save keeps everything pending for
        ''' another try.
        ''' </summary>
        Public Sub SaveChanges() Implements IMoneyAccountsRepository.SaveChanges
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the changes into a context the caller owns without saving it, so several
        ''' repositories can be committed together. The caller then saves the context and calls
        ''' ClearChanges itself.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            Dim changedIds = _changedAccounts.Select(Function(x) x.AccountUID).ToList()
            Dim rows = context.GeldkontenSet.Where(Function(x) changedIds.Contains(x.GeldkontoUID)).ToDictionary(Function(x) x.GeldkontoUID)
            ' Only edits whose row still exists are copied. An edited account with no row is left
            ' out without an error.
            For Each account In _changedAccounts.Where(Function(x) rows.ContainsKey(x.AccountUID))
                CopyTo(account, rows(account.AccountUID))
            Next
            Dim deletedIds = _deletedAccounts.ToList()
            ' Rows are looked up by key in the context and marked for removal. Keys with no row
            ' remove nothing.
            context.GeldkontenSet.RemoveRange(context.GeldkontenSet.Where(Function(x) deletedIds.Contains(x.GeldkontoUID)))
            For Each account In _newAccounts
                ' CopyTo never writes GeldkontoUID, so a new row takes the account's key here.
                Dim row As New Geldkonten With {.GeldkontoUID = account.AccountUID}
                CopyTo(account, row)
                context.GeldkontenSet.Add(row)
            Next
        End Sub

        ''' <summary>
        ''' Maps a stored row to a model, casting the stored type numbers to their enums. CopyTo is
        ''' the reverse.
        ''' </summary>
        Private Shared Function ToAccount(x As Geldkonten) As MoneyAccount
            Return New MoneyAccount With {
                .AccountUID = x.GeldkontoUID, .ParentAccountUID = x.ParentUID, .RootAccountUID = x.StammUID,
                .BusinessUID = x.BetriebUID, .DepartmentUID = x.AbteilungUID, .GroupUID = x.GruppeUID, .SymbolUID = x.SymbolUID, .TypeUID = x.TypUID,
                .Name = x.Bezeichnung, .Shortname = x.Kürzel, .Color = x.Farbe, .ValidFrom = x.GültigAb, .ValidUntil = x.GültigBis,
                .AccountNumber = x.FiBuKonto, .BalanceAccount = x.KontoNr, .Type = x.Typ, .WarningThreshold = x.Warnbestand, .MinimumThreshold = x.Mindestbestand,
                .TerminalEndType = CType(x.KassensturzTyp, GeldkontoKassensturzTypen), .TerminalResultType = CType(x.EndbestandTyp, GeldkontoEndbestandTypen),
                .TerminalCloseType = CType(x.AbschlussTyp, GeldkontoAbschlussTypen), .Visibility = CType(x.Sichtbarkeitslevel, Sichtbarkeitslevel),
                .BonNumberAutoCreationEnabled = x.BelegNrAuto, .BonNumberInterval = x.BelegNrIntervall, .BonNumberOption = x.BelegNrOption,
                .BonNumberPrefix = x.BelegNrPräfix, .BonNumberSuffix = x.BelegNrSuffix, .BookingsPerDay = x.BuchungenProTag,
                .DocumentsFolder = x.DokumenteOrdner, .FilesPrefix = x.DokumentePräfix, .FilesSuffix = x.DokumenteSuffix}
        End Function

        ''' <summary>
        ''' Writes every field except GeldkontoUID, so an edit can never change which row an account
        ''' refers to.
        ''' </summary>
        Private Shared Sub CopyTo(account As MoneyAccount, row As Geldkonten)
            row.ParentUID = account.ParentAccountUID
            row.StammUID = account.RootAccountUID
            row.BetriebUID = account.BusinessUID
            row.AbteilungUID = account.DepartmentUID
            row.GruppeUID = account.GroupUID
            row.SymbolUID = account.SymbolUID
            row.TypUID = account.TypeUID
            row.Bezeichnung = account.Name
            row.Kürzel = account.Shortname
            row.Farbe = account.Color
            row.GültigAb = account.ValidFrom
            row.GültigBis = account.ValidUntil
            row.FiBuKonto = account.AccountNumber
            row.KontoNr = account.BalanceAccount
            row.Typ = account.Type
            row.Warnbestand = account.WarningThreshold
            row.Mindestbestand = account.MinimumThreshold
            row.KassensturzTyp = account.TerminalEndType
            row.EndbestandTyp = account.TerminalResultType
            row.AbschlussTyp = account.TerminalCloseType
            row.Sichtbarkeitslevel = account.Visibility
            row.BelegNrAuto = account.BonNumberAutoCreationEnabled
            row.BelegNrIntervall = account.BonNumberInterval
            row.BelegNrOption = account.BonNumberOption
            row.BelegNrPräfix = account.BonNumberPrefix
            row.BelegNrSuffix = account.BonNumberSuffix
            row.BuchungenProTag = account.BookingsPerDay
            row.DokumenteOrdner = account.DocumentsFolder
            row.DokumentePräfix = account.FilesPrefix
            row.DokumenteSuffix = account.FilesSuffix
        End Sub
    End Class
End Namespace
