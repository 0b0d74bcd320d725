' Opens editing of the money accounts and reports the outcome as a Boolean.
Namespace Cashbook.Commands
    Public Interface IEditMoneyAccountsCommand

        Function EditMoneyAccounts() As Boolean

    End Interface
End Namespace
