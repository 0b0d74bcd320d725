' Tests a database connection from a server, a database, an integrated-security flag, a user and a
' password.
Namespace IO.Commands
	Public Interface ICheckDatabaseConnectionCommand

		Sub CheckConnection(server As String, database As String, useIntegratedSecurity As Boolean, user As String, password As String)

	End Interface
End Namespace
