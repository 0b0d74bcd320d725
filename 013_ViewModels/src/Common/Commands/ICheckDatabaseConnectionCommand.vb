' Checks the database connection and reports the result as a Boolean.
Namespace Common.Commands
    Public Interface ICheckDatabaseConnectionCommand

        Function CheckConnection() As Boolean

    End Interface
End Namespace
