Imports System.Data.OleDb

Namespace Datenbanken
    ''' <summary>
    ''' OleDb connection to a Jet database file plus shared helpers that read single fields, open
    ''' readers and fill tables.
    ''' </summary>
    Public Class DatenbankOleDb
        Inherits Datenbank

        Public Property DBConnection As OleDbConnection
        Public ReadOnly Property DatabasePath As String

        Public Overrides ReadOnly Property ConnectionString As String
            Get
                Return If(DBConnection?.ConnectionString, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Opens the database file with the given password; False when it can't be opened. A missing
        ''' file makes no connection (under Mono an OleDbConnection's finalizer ends the process).
        ''' </summary>
        Public Function InitDatabase(ByVal Path As String, ByVal User As String, ByVal Password As String,
                                     ByVal [ReadOnly] As Boolean, ByVal Exclusive As Boolean) As Boolean
            _DatabasePath = Path
            Dim mode As String = If([ReadOnly], "Read", "ReadWrite") & If(Exclusive, "|Share Exclusive", "|Share Deny None")
            If Not IO.File.Exists(Path) Then Return False
            Try
                DBConnection = New OleDbConnection($"Provider=Microsoft.Jet.OLEDB.4.0; Data Source={Path};Jet OLEDB:Database Password={Password};Mode={mode}")
                DBConnection.Open()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads FieldName from the first row the query returns; False when there is no row or the
        ''' field can't be read, and FieldValue then stays as it was.
        ''' </summary>
        Public Shared Function GetSingleFieldValueFromTableRow(Of T)(ByVal Connection As OleDbConnection, ByVal Sql As String,
                                                                    ByVal CloseConnection As Boolean, ByVal FieldName As String,
                                                                    ByRef FieldValue As T) As Boolean
            Try
                If Connection.State <> ConnectionState.Open Then Connection.Open()
                Using command As New OleDbCommand(Sql, Connection)
                    Using reader = command.ExecuteReader()
                        If Not reader.Read() OrElse reader.IsDBNull(reader.GetOrdinal(FieldName)) Then Return False
                        FieldValue = CType(reader(FieldName), T)
                        Return True
                    End Using
                End Using
            Catch
                Return False
            Finally
                If CloseConnection Then Connection.Close()
            End Try
        End Function

        ''' <summary>
        ''' Opens a reader over the query; Nothing with LastError set when that fails.
        ''' CloseConnection closes the connection together with the reader.
        ''' </summary>
        Public Shared Function OpenDataReader(ByVal Connection As OleDbConnection, ByVal Sql As String,
                                             ByVal CloseConnection As Boolean, ByRef LastError As Exception) As OleDbDataReader
            Try
                If Connection.State <> ConnectionState.Open Then Connection.Open()
                Using command As New OleDbCommand(Sql, Connection)
                    Return command.ExecuteReader(If(CloseConnection, CommandBehavior.CloseConnection, CommandBehavior.Default))
                End Using
            Catch ex As Exception
                LastError = ex
                Return Nothing
            End Try
        End Function

        Public Shared Function CreateDataTableFromSQL(ByVal Sql As String, ByVal TableName As String, ByVal ConnectionString As String) As DataTable
            Dim table As New DataTable(TableName)
            Using adapter As New OleDbDataAdapter(Sql, ConnectionString)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Lieferung des Wertes aus dem angegebenen Feld; der Default bei fehlendem Feld, DBNull
        ''' oder einem Wert, der sich nicht umwandeln lässt.
        ''' </summary>
        Public Overloads Shared Function Value(Of T)(ByVal DataReader As OleDbDataReader, ByVal FieldName As String, ByVal [Default] As T) As T
            Value = [Default]
            Try
                Value = CType(DataReader.GetValue(DataReader.GetOrdinal(FieldName)), T)
            Catch
            End Try
        End Function

    End Class
End Namespace
