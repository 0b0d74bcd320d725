' Shows the account that belongs to an employment id and returns nothing.
Namespace Cashbook.Commands
    Public Interface IOpenEmploymentAccountCommand

        Sub ShowAccount(employmentId As Guid)

    End Interface
End Namespace
