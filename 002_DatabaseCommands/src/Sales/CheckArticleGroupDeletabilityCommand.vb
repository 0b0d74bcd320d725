' Reports whether an article group within a stock can be deleted. The batch sets a BIT flag if
' ZeitraumUmsätze holds any row with that WarengruppeId and BestandId, and the method inverts that
' flag. Connections are created per call from the injected factory, so the structure keeps no open
' state between checks.
Imports System.Data.SqlClient
Imports ViewModels.Sales.Commands

Namespace Sales

    Public Structure CheckArticleGroupDeletabilityCommand
        Implements ICheckArticleGroupDeletabilityCommand

        Private _connectionStringFactory As Func(Of String)

        Public Sub New(connectionStringFactory As Func(Of String))

            If connectionStringFactory Is Nothing Then Throw New ArgumentNullException(NameOf(connectionStringFactory))

            _connectionStringFactory = connectionStringFactory

        End Sub

        Public Async Function IsArticleGroupDeletableAsync(stock As Integer, articleGroup As Integer) As Task(Of Boolean) Implements ICheckArticleGroupDeletabilityCommand.IsArticleGroupDeletableAsync

            Using sqlConnection As New SqlConnection(_connectionStringFactory.Invoke)

                ' EXISTS can stop at the first matching row, and the final SELECT returns exactly
                ' one row, so ExecuteScalar always gets a value to read.
                Dim sql As String = "
DECLARE @Exists BIT = 0;

IF EXISTS (
	SELECT ZeitraumUmsatzUID 
	FROM ZeitraumUmsätze 
	WHERE WarengruppeId = @ArticleGroup AND 
		BestandId = @Stock
) set @Exists = 1;

SELECT @Exists;"

                Using sqlCommand As New SqlCommand(sql, sqlConnection)

                    sqlCommand.Parameters.Add("@ArticleGroup", SqlDbType.Int).Value = articleGroup
                    sqlCommand.Parameters.Add("@Stock", SqlDbType.Int).Value = stock

                    Await sqlConnection.OpenAsync()

                    Return CType(Await sqlCommand.ExecuteScalarAsync, Integer) = False

                End Using

            End Using

        End Function

    End Structure


End Namespace
