' Reads and sets the Service Broker flag of a SQL Server database through ADO.NET. Both public
' methods build a connection string from the same five arguments via GetConnectionString, then
' open their own connection and run one statement. They dispose everything before returning, keep
' no state between calls and rethrow any exception to the caller.
Imports System.Data.SqlClient
Imports ViewModels.ProductAssistant

Namespace ProductAssistant
Public Class ServiceBrokerCommands
    Implements IServiceBrokerEnabledCommand, IEnableServiceBrokerCommand
    Public Sub New()
    End Sub

    Private Function GetConnectionString(server As String,
                                         database As String,
                                         user As String,
                                         password As String,
                                         useIntegratedSecurity As Boolean) As String
        ' Integrated security, user and password are all set, and SqlClient uses the Windows
        ' identity when IntegratedSecurity is True; the connect timeout is 60 seconds.
        Dim builder = New SqlConnectionStringBuilder With {
            .DataSource = server,
            .InitialCatalog = database,
            .UserID = user,
            .Password = password,
            .IntegratedSecurity = useIntegratedSecurity,
            .MultipleActiveResultSets = True,
            .ConnectTimeout = 60
        }
        Return builder.ToString
    End Function

    Public Function GetServiceBrokerEnabledState(server As String, database As String, user As String, password As String, useIntegratedSecurity As Boolean) As Boolean Implements IServiceBrokerEnabledCommand.GetServiceBrokerEnabledState
        Try
            Dim cs = GetConnectionString(server, database, user, password, useIntegratedSecurity)
            Using c = New SqlConnection(cs)
                c.Open()
                Using cmd = c.CreateCommand()
                    cmd.CommandText = "SELECT is_broker_enabled FROM sys.databases WHERE name = @name;"
                    cmd.Parameters.AddWithValue("@name", database)
                    Using r = cmd.ExecuteReader
                        ' The result of Read is not checked, so when no row in sys.databases has
                        ' this name the next line raises an exception instead of returning False.
                        r.Read()
                        Return r.GetBoolean(r.GetOrdinal("is_broker_enabled"))
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function SetServiceBrokerEnabled(server As String, database As String, user As String, password As String, useIntegratedSecurity As Boolean) As Boolean Implements IEnableServiceBrokerCommand.SetServiceBrokerEnabled
        Try
            Dim cs = GetConnectionString(server, database, user, password, useIntegratedSecurity)
            Using c = New SqlConnection(cs)
                c.Open()
                Using cmd = c.CreateCommand()
                    ' ALTER DATABASE cannot take the database name as a parameter, so the name is
                    ' bracket-quoted with each ] doubled; for example a]b becomes [a]]b]. WITH
                    ' ROLLBACK IMMEDIATE rolls back other sessions' open transactions so the
                    ' change does not wait for them.
                    cmd.CommandText = $"ALTER DATABASE [{database.Replace("]", "]]")}] SET ENABLE_BROKER WITH ROLLBACK IMMEDIATE"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function
End Class
End Namespace
