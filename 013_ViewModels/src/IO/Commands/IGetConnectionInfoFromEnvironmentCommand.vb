' Reads connection info from the environment, either paired with a string or from a named file.
Imports GLDatabaseConnector.ConnectionInfos

Namespace IO.Commands
	Public Interface IGetConnectionInfoFromEnvironmentCommand

		Function GetConnectionInfo() As Tuple(Of String, ConnectionInfo)

		Function GetConnectionInfo(fileName As String) As ConnectionInfo

	End Interface
End Namespace
