' Decides whether an article in a given stock may be deleted by asking SQL Server whether any
' ZeitraumUmsätze row still references that ArtikelId and BestandId pair. The answer is True only
' when no such row exists. The connection string factory passed to the constructor is invoked on
' every check, so each call opens and disposes its own connection.
Imports System.Data.SqlClient
Imports ViewModels.Sales.Commands

Namespace Sales

    Public Structure CheckArticleDeletabilityCommand
        Implements ICheckArticleDeletabilityCommand

        Private _connectionStringFactory As Func(Of String)

        Public Sub New(connectionStringFactory As Func(Of String))

            If connectionStringFactory Is Nothing Then Throw New ArgumentNullException(NameOf(connectionStringFactory))

            _connectionStringFactory = connectionStringFactory

        End Sub

        Public Async Function IsArticleDeletableAsync(stock As Integer, article As Integer) As Task(Of Boolean) Implements ICheckArticleDeletabilityCommand.IsArticleDeletableAsync

            Using sqlConnection As New SqlConnection(_connectionStringFactory.Invoke)

                Dim sql As String = "
DECLARE @Exists BIT = 0;

IF EXISTS (
	SELECT ZeitraumUmsatzUID 
	FROM ZeitraumUmsätze 
	WHERE ArtikelId = @Article AND 
		BestandId = @Stock
) set @Exists = 1;

SELECT @Exists;"

                Using sqlCommand As New SqlCommand(sql, sqlConnection)

                    sqlCommand.Parameters.Add("@Article", SqlDbType.Int).Value = article
                    sqlCommand.Parameters.Add("@Stock", SqlDbType.Int).Value = stock

                    Await sqlConnection.OpenAsync()

                    ' A BIT of 1 arrives as True, converts to -1, and -1 = False (0) gives False,
                    ' meaning not deletable; a BIT of 0 gives True.
                    Return CType(Await sqlCommand.ExecuteScalarAsync, Integer) = False

                End Using

            End Using

        End Function

    End Structure

End Namespace
