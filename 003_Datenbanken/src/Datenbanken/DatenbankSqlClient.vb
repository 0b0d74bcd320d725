Imports System.Data.SqlClient
Imports System.IO

Namespace Datenbanken
    ''' <summary>
    ''' SqlClient connection plus shared helpers that read fields, back up a database and map query
    ''' results to objects.
    ''' </summary>
    Public Class DatenbankSqlClient
        Inherits Datenbank

        Private _SqlConnection As SqlConnection

        ''' <summary>
        ''' Neue Instanz erzeugen
        ''' </summary>
        Public Sub New()
            _SqlConnection = New SqlConnection()
        End Sub

        ''' <summary> Datenbankobjekt liefern </summary>
        Public Property DBConnection As SqlConnection
            Get
                If _SqlConnection Is Nothing Then _SqlConnection = New SqlConnection(Me.ConnectionString)
                Return _SqlConnection
            End Get
            Set(ByVal value As SqlConnection)
                _SqlConnection = value
            End Set
        End Property

        Public Overrides ReadOnly Property ConnectionString As String
            Get
                If _SqlConnection IsNot Nothing Then
                    Return _SqlConnection.ConnectionString
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Lieferung des Wertes aus dem angegebenen Feld
        ''' </summary>
        ''' <param name="DataReader">Datenstrom mit einem gültigen Datensatz. ReadOnly </param>
        ''' <param name="FieldName">Feldname. Gross/Kleinschreibung wird nicht berücksichtigt</param>
        Public Shared Function Value(ByVal DataReader As SqlDataReader, ByVal FieldName As String, ByVal [Default] As String) As String
            ' The default is assigned first. Any failure below (an unknown field name, DBNull, or
            ' a column that is not a string) is swallowed by the empty Catch and leaves the
            ' default unchanged.
            Value = [Default]
            Try
                Value = DataReader.GetString(DataReader.GetOrdinal(FieldName))
            Catch
            End Try
        End Function

        ''' <summary>
        ''' Lieferung des Wertes aus dem angegebenen Feld
        ''' </summary>
        ''' <param name="DataReader">Datenstrom mit einem gültigen Datensatz. ReadOnly </param>
        ''' <param name="FieldName">Feldname. Gross/Kleinschreibung wird nicht berücksichtigt</param>
        Public Shared Function Value(ByVal DataReader As SqlDataReader, ByVal FieldName As String, ByVal [Default] As Integer) As Integer
            ' Same pattern: a DBNull, a missing column or a value that cannot convert to Integer
            ' leaves the default in place.
            Value = [Default]
            Try
                Value = CType(DataReader.GetValue(DataReader.GetOrdinal(FieldName)), Integer)
            Catch
            End Try
        End Function

        ''' <summary>
        ''' Backup the database
        ''' </summary>
        ''' <param name="conString">Datenbankverbindung</param>
        ''' <param name="dbName">Datenbankname</param>
        ''' <param name="folder">Verzeichnis</param>
        ''' <param name="fileName">Dateiname</param>
        ''' <param name="backupName">Backupname</param>
        Public Shared Sub BackupDatabase(ByVal conString As String, ByVal dbName As String, ByVal folder As String, ByVal fileName As String, ByVal backupName As String)
            ' The database name and the target file are passed as parameters, not concatenated
            ' into the SQL. FORMAT and INIT overwrite any existing backup sets in the target file.
            ' The path is resolved by the SQL Server service, so the folder must exist and be
            ' writable from the server's side.
            Dim backupCommand As String = "BACKUP DATABASE @dbName TO  DISK = @backupFile WITH FORMAT, INIT, SKIP"

            Using myConnection As New SqlConnection(conString)
                myConnection.Open()

                Using myCommand As New SqlCommand(backupCommand, myConnection)
                    myCommand.Parameters.AddWithValue("@dbName", dbName)
                    myCommand.Parameters.AddWithValue("@backupFile", Path.Combine(folder, fileName))
                    myCommand.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Liefert die korrekte Schreibweise einer Guid zurück, um diese als Where-Kriterium zu nutzen.
        ''' </summary>
        ''' <param name="id">Item-Guid</param>
        ''' <remarks>Syntax mit Microsoft SQL Server Datenbank</remarks>
        Public Shared Function GetUIDAsFilterString(id As Guid) As String
            ' The Guid is formatted in its default hyphenated form, so the result can be placed
            ' directly into a WHERE clause.
            Return String.Format("cast('{0}' as uniqueidentifier)", id)
        End Function

        ''' <summary>
        ''' Liefert die Guids als kommagetrennte Auflistung wieder
        ''' </summary>
        ''' <param name="ids">Die Guids die in der resultierenden Zeichenfolge aufgelistet werden sollen.</param>
        Public Shared Function GetUIDsAsFilterString(ids As IEnumerable(Of Guid)) As String
            ' An empty sequence yields an empty string, so callers that build an IN (...) list
            ' must handle that case themselves. Two ids give two cast expressions joined by one
            ' comma.
            Dim sb As New Text.StringBuilder
            For Each item In ids
                'Anfügen der Daten (Achtung: immer ein Komma hinten dran!)
                sb.Append(String.Format("cast('{0}' as uniqueidentifier),", item.ToString))
            Next

            'Letztes Komma entfernen
            If sb.Length > 0 Then sb.Remove(sb.Length - 1, 1)
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Holt sich die Liste der Datenbankergebnisse und konvertiert diese in die entsprechende Entität
        ''' </summary>
        ''' <param name="cmd">Abzusetzender Befehl</param>
        ''' <param name="entryConverter">Funktion die aus der DataRow das Modell baut</param>
        ''' <remarks>Die entryConverter-Funktion sollte so implementiert sein, dass diese kein DB-Ergebnis mehr (z.B. mittels Lazy Loading) anfragen kann. Ansonsten schlägt die Datenbankverbindung fehl.</remarks>
        Public Shared Function GetResult(Of T)(cmd As SqlCommand, entryConverter As Func(Of DataRow, T)) As List(Of T)
            ' Fill opens the command's connection if it is closed and closes it again. All rows
            ' are buffered in the DataTable before the converter runs.
            Dim adp As New SqlDataAdapter(cmd)
            Dim dt As New DataTable
            adp.Fill(dt)

            Dim result As New List(Of T)
            For rowIndex As Integer = 0 To dt.Rows.Count - 1
                'Daten überprüfen und ggf. ergänzen
                result.Add(entryConverter.Invoke(dt.Rows(rowIndex)))
            Next

            Return result
        End Function

        Public Shared Function GetResultDictionary(Of TKey, T)(cmd As SqlCommand, entryConverter As Func(Of DataRow, T), keyMember As String) As Dictionary(Of TKey, T)
            Dim adp As New SqlDataAdapter(cmd)
            Dim dt As New DataTable
            adp.Fill(dt)

            Dim result As New Dictionary(Of TKey, T)
            For rowIndex As Integer = 0 To dt.Rows.Count - 1
                'Daten überprüfen und ggf. ergänzen
                Dim resultItem = entryConverter.Invoke(dt.Rows(rowIndex))
                ' The key is read by reflection from the public property named keyMember on the
                ' converted object. If no such property exists, GetProperty returns Nothing and
                ' the call throws. A duplicate key makes Add throw, which aborts the whole load.
                result.Add(resultItem.GetType.GetProperty(keyMember).GetValue(resultItem), resultItem)
            Next

            Return result
        End Function

    End Class

End Namespace
