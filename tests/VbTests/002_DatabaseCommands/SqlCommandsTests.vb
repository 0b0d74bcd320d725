Imports System.Data.SqlClient
Imports DatabaseCommands.Customers
Imports DatabaseCommands.DataUpdates
Imports DatabaseCommands.ProductAssistant
Imports Xunit

Namespace DatabaseCommands
    ''' <summary>
    ''' 002's T-SQL commands against the SQL Server stand-in, on the suite's MariaDB database.
    ''' </summary>
    Public Class SqlCommandsTests
        ''' <summary>
        ''' Opens a fresh connection for each call and returns ExecuteScalar's result: the first
        ''' column of the first row. It returns Nothing for statements that yield no rows. Setup,
        ''' assertions and cleanup all go through it.
        ''' </summary>
        Private Shared Function Execute(sql As String, ParamArray parameters() As SqlParameter) As Object
            Using connection As New SqlConnection(ServiceSettings.SqlServerConnectionString())
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.AddRange(parameters)
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Function

        <Fact>
        Public Async Function NewCustomerIdFollowsTheHighestCustomerNumber() As Task
            ' COALESCE makes an empty table count as 0, so the CInt never sees a DBNull.
            Dim highest = CInt(Execute("SELECT COALESCE(MAX(Kundennummer), 0) FROM kd.Kunden"))
            Dim id = Guid.NewGuid()
            ' The new row's number is 5 above the current maximum. If the maximum is 40, the row
            ' gets 45 and the command must answer 46. That shows it follows the highest number,
            ' not the row count.
            Execute("INSERT INTO kd.Kunden (KundeUID, Kundennummer, Rabatt, Storniert, VIPLevel, Debitor, Kreditor, Typ) VALUES (@id, @number, 0, 0, 0, 0, 0, 0)",
                    New SqlParameter("@id", id), New SqlParameter("@number", highest + 5))
            Try
                Dim command As New GenerateCustomerIdCommand(AddressOf ServiceSettings.SqlServerConnectionString)
                ' The command takes a connection-string factory, not a string, and reads the next
                ' number asynchronously.
                Assert.Equal(highest + 6, Await command.GetCustomerIdAsync())
            Finally
                ' Only the inserted row is removed, found by its random id.
                Execute("DELETE FROM kd.Kunden WHERE KundeUID = @id", New SqlParameter("@id", id))
            End Try
        End Function

        <Fact>
        Public Sub EnablingTheServiceBrokerTurnsItsStateOn()
            Const database As String = "broker_test_002"
            ' Dropping first clears a database left over from an aborted run. The freshly created
            ' one then has the broker off, which the first assertion relies on.
            Execute($"DROP DATABASE IF EXISTS [{database}]")
            Execute($"CREATE DATABASE [{database}]")
            Try
                Dim commands As New ServiceBrokerCommands()
                Dim server = ServiceSettings.SqlServerAddress()
                Dim user = ServiceSettings.Get("SQLSERVER_USER")
                Dim password = ServiceSettings.Get("SQLSERVER_PASSWORD")
                Assert.False(commands.GetServiceBrokerEnabledState(server, database, user, password, False))
                commands.SetServiceBrokerEnabled(server, database, user, password, False)
                Assert.True(commands.GetServiceBrokerEnabledState(server, database, user, password, False))
            Finally
                ' Runs in Finally, so the throwaway database is dropped even if an assertion
                ' fails.
                Execute($"DROP DATABASE [{database}]")
            End Try
        End Sub

        <Fact>
        Public Sub WrongPasswordFailsAsSqlException()
            Dim commands As New ServiceBrokerCommands()
            ' A failed login reaches the caller as the client's own SqlException rather than being
            ' wrapped or swallowed.
            Assert.Throws(Of SqlException)(Sub() commands.GetServiceBrokerEnabledState(ServiceSettings.SqlServerAddress(),
                ServiceSettings.Get("MARIADB_DATABASE"), ServiceSettings.Get("SQLSERVER_USER"), "wrong", False))
        End Sub

        <Fact>
        Public Sub DataUpdatesMergeADaysEntriesAndCancelNegativeDemands()
            Dim type = Guid.NewGuid()
            Dim demand = Guid.NewGuid()
            Dim day = New Date(2026, 3, 2)
            ' Seeds three entries of one type on one day, at 08:00, 09:00 and 10:00, with the
            ' values 2, NULL and 5.
            Execute("INSERT INTO Info_Einträge (InfotypUID, Datum, InfoID, Wert) VALUES (@t, @d1, 1, 2), (@t, @d2, 2, NULL), (@t, @d3, 3, 5)",
                    New SqlParameter("@t", type), New SqlParameter("@d1", day.AddHours(8)),
                    New SqlParameter("@d2", day.AddHours(9)), New SqlParameter("@d3", day.AddHours(10)))
            ' A demand with a negative BDID. The run is expected to cancel it.
            Execute("INSERT INTO Bedarf (BDUID, BDID, BetriebUID, Storno) VALUES (@id, -1, @id, 0)", New SqlParameter("@id", demand))
            Try
                Call New OfficeDataUpdatesCommand().RunDataUpdates(ServiceSettings.SqlServerConnectionString())

                ' The run merges the day's three entries into a single row.
                Assert.Equal(1L, CLng(Execute("SELECT COUNT(*) FROM Info_Einträge WHERE InfotypUID = @t", New SqlParameter("@t", type))))
                ' The merged row sits at midnight of that day and holds 7, which is 2 + 5. The
                ' NULL value adds nothing.
                Assert.Equal(7.0, CDbl(Execute("SELECT Wert FROM Info_Einträge WHERE InfotypUID = @t AND Datum = @d", New SqlParameter("@t", type), New SqlParameter("@d", day))))
                ' The negative demand is now cancelled and has BDID Integer.MaxValue, so the query
                ' finds it only with Storno = 1.
                Assert.Equal(Integer.MaxValue, CInt(Execute("SELECT BDID FROM Bedarf WHERE BDUID = @id AND Storno = 1", New SqlParameter("@id", demand))))
                ' The same run leaves exactly 13 customization objects with that ProgId.
                Assert.Equal(13L, CLng(Execute("SELECT COUNT(*) FROM dbo.CustomizationObjects WHERE ProgId = 5500")))
            Finally
                ' Both cleanups match the random ids, so rows from other tests stay untouched.
                Execute("DELETE FROM Info_Einträge WHERE InfotypUID = @t", New SqlParameter("@t", type))
                Execute("DELETE FROM Bedarf WHERE BDUID = @id", New SqlParameter("@id", demand))
            End Try
        End Sub
    End Class
End Namespace
