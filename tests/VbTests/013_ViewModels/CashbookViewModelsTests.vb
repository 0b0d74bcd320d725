Imports Repositories.Cashbook
Imports VbTests.DataTests
Imports ViewModels.Cashbook
Imports Xunit

''' <summary>013's cashbook screens on 012's cashbook unit of work on MariaDB.</summary>
Public Class CashbookViewModelsTests

    <Fact>
    Public Async Function ASideTerminalDeletedBeforeSavingIsNotStoredAndOneDeletedAfterSavingIsCancelled() As Task
        ' The screen works through a cashbook unit of work on the shared test context factory, so
        ' its saves reach the real tables.
        Dim viewModel As New MoneyAccountsViewModel(New CashbookUnitOfWork(Contexts.ContextFactory), New SignedIn())
        Await viewModel.LoadDataAsync()
        viewModel.CreateNewMoneyAccount()
        ' The new account's UID is kept for the query and the cleanup below, because the account's
        ' rows are only found through it.
        Dim account = viewModel.SelectedAccount.AccountUID
        viewModel.CreateNewSideTerminal()
        Dim kept = viewModel.SelectedSideTerminal
        ' This second terminal is created and deleted before any save, so it must never reach the
        ' database.
        viewModel.CreateNewSideTerminal()
        viewModel.DeleteSelectedSideTerminal()
        Try
            Await viewModel.SaveDataAsync()
            ' The kept terminal is already stored at this point, so deleting it now is expected to
            ' mark it as cancelled, not remove its row.
            viewModel.SelectedSideTerminal = kept
            viewModel.DeleteSelectedSideTerminal()
            Await viewModel.SaveDataAsync()

            Using context = Contexts.ContextFactory.Invoke()
                Dim stored = context.NebenkassenSet.Where(Function(x) x.GeldkontoUID = account).ToList()
                ' Exactly one row is expected: the kept terminal, flagged Storniert.
                Assert.Equal({(kept.SideTerminalUID, True)}, stored.Select(Function(x) (x.NebenkasseUID, x.Storniert)))
            End Using
        Finally
            ' Terminals are removed before the account they hang on, and this happens even when an
            ' assertion fails.
            RemoveRows(Function(c) c.NebenkassenSet, Function(x) x.GeldkontoUID = account)
            RemoveRows(Function(c) c.GeldkontenSet, Function(x) x.GeldkontoUID = account)
        End Try
    End Function

End Class
