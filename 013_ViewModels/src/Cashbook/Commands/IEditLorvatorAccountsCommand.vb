' Cashbook command that edits one kind of account list and reports a Boolean outcome.
Namespace Cashbook.Commands
    Public Interface IEditLorvatorAccountsCommand

        Function EditLorvatorAccounts() As Boolean

    End Interface
End Namespace
