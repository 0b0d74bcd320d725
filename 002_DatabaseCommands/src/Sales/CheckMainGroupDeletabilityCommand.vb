' Checks whether a main group in a stock is still referenced by ZeitraumUmsätze through
' HauptgruppeId and BestandId, and returns True only when no such row exists. Each call invokes
' the constructor's factory for a fresh connection string, then disposes the command and the
' connection when it finishes.
Imports System.Data.SqlClient
Imports ViewModels.Sales.Commands

Namespace Sales

    Public Structure CheckMainGroupDeletabilityCommand
        Implements ICheckMainGroupDeletabilityCommand

        Private _connectionStringFactory As Func(Of String)

        Public Sub New(connectionStringFactory As Func(Of String))

            ' Rejecting a null factory here keeps the Invoke call in IsMainGroupDeletableAsync
            ' from failing later.
            If connectionStringFactory Is Nothing Then Throw New ArgumentNullException(NameOf(connectionStringFactory))

            _connectionStringFactory = connectionStringFactory

        End Sub

        Public Async Function IsMainGroupDeletableAsync(stock As Integer, mainGroup As Integer) As Task(Of Boolean) Implements ICheckMainGroupDeletabilityCommand.IsMainGroupDeletableAsync

            Using sqlConnection As New SqlConnection(_connectionStringFactory.Invoke)

                Dim sql As String = "
DECLARE @Exists BIT = 0;

IF EXISTS (
	SELECT ZeitraumUmsatzUID 
	FROM ZeitraumUmsätze 
	WHERE HauptgruppeId = @MainGroup AND 
		BestandId = @Stock
) set @Exists = 1;

SELECT @Exists;"

                Using sqlCommand As New SqlCommand(sql, sqlConnection)

                    sqlCommand.Parameters.Add("@MainGroup", SqlDbType.Int).Value = mainGroup
                    sqlCommand.Parameters.Add("@Stock", SqlDbType.Int).Value = stock

                    Await sqlConnection.OpenAsync()

                    ' A flag of 0 converts to 0 and equals False, so an unused main group yields
                    ' True.
                    Return CType(Await sqlCommand.ExecuteScalarAsync, Integer) = False

                End Using

            End Using

        End Function

    End Structure


End Namespace
