' Runs one-off data corrections against a SQL Server database over a single connection that
' RunDataUpdates opens and shares with each step. Negative Bedarf ids are cancelled and shifted
' into the non-negative range. Same-day duplicate Info_Einträge rows are merged into one row that
' carries their summed value, and then every Datum is cut to midnight. Customization objects for
' the Beat Team tree are inserted if they are missing. On a second run each step finds nothing
' left to change, because the filters match only uncorrected rows and inserts are limited to UIDs
' not yet present.
Imports System.Text
Imports Datenbanken.Datenbank
Imports Datenbanken.DatenbankSqlClient

Namespace DataUpdates
  Public Class OfficeDataUpdatesCommand
    ''' <summary>
    ''' A null, empty or whitespace connection string makes the call do nothing; otherwise the three
    ''' steps run in this order on one open connection, which the Using block disposes even if a
    ''' step throws.
    ''' </summary>
    Public Sub RunDataUpdates(conString As String)
      If Not String.IsNullOrWhiteSpace(conString) Then
        Using con As New SqlClient.SqlConnection(conString)
          con.Open()
          CorrectBedarf(con)
          CorrectDayInfos(con)
          AddBeatTeamCustomizationsIfNeccessary(con)
        End Using
      End If
    End Sub

    ''' <summary>
    ''' Marks every negative BDID as cancelled and adds 2^31 to it, mapping -2147483648..-1 onto
    ''' 0..2147483647, so -1 becomes 2147483647; corrected rows are no longer negative, so later
    ''' runs skip them.
    ''' </summary>
    Private Sub CorrectBedarf(con As SqlClient.SqlConnection)
      Dim query As String = $"UPDATE [dbo].[Bedarf]
          SET 
            [Storno] = 1,
            [BDID] = [BDID] + {2147483648}
          WHERE
            [BDID] < 0"
      Using cmd As New SqlClient.SqlCommand(query, con)
        cmd.ExecuteNonQuery()
      End Using
    End Sub
    Private Sub CorrectDayInfos(con As SqlClient.SqlConnection)
      Dim query As String
      ' Finds each InfotypUID with more than one entry on the same calendar day, comparing only
      ' the date part of Datum.
      query = "SELECT        
            [InfotypUID], 
            CONVERT(date, [Datum]) AS JustDate, 
            COUNT([InfotypUID]) AS COUNT
          FROM [Info_Einträge]
          GROUP BY 
            [InfotypUID], 
            CONVERT(date, [Datum])
          HAVING
            (COUNT([InfotypUID]) > 1)"

      Using cmd As New SqlClient.SqlCommand(query, con)
        Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader
        While reader.Read
          Dim infoTypUID As Guid = reader.GetFieldValue(Of Guid)(reader.GetOrdinal("InfotypUID"))
          Dim beginDate As DateTime = reader.GetFieldValue(Of DateTime)(reader.GetOrdinal("JustDate")).Date
          Dim endDate As DateTime = beginDate.AddDays(1)
          ' Fetches that day's entries (Datum from beginDate inclusive to endDate exclusive)
          ' sorted by Value, where a NULL Wert becomes Integer.MaxValue so empty entries sort
          ' last; the Wert column reports NULL as 0, and the Replace calls turn # date delimiters
          ' into single quotes.
          Using entriesCommand As New SqlClient.SqlCommand($"SELECT 
                [InfotypUID],
                [Datum],
                CASE
		              WHEN [Wert] IS NULL THEN 0
		              ELSE [Wert] 
                END AS Wert,
                CASE
		              WHEN [Wert] IS NULL THEN {Integer.MaxValue}
		              ELSE [Wert] 
                END AS Value
              FROM [Info_Einträge]
              WHERE 
                [InfotypUID] = {ToDBString(CObj(infoTypUID))} AND
                [Datum] >= {ToDBString(beginDate).Replace("#"c, "'"c)} AND 
                [Datum] < {ToDBString(endDate).Replace("#"c, "'"c)} 
              ORDER BY 
                Value", con)
            Dim entriesReader As SqlClient.SqlDataReader = entriesCommand.ExecuteReader
            ' The grouping query guarantees at least two rows, so this first Read lands on the row
            ' that is kept and receives the total.
            entriesReader.Read()
            Dim typeOrdinal As Integer = entriesReader.GetOrdinal("InfotypUID")
            Dim dateOrdinal As Integer = entriesReader.GetOrdinal("Datum")
            Dim valueOrdinal As Integer = entriesReader.GetOrdinal("Wert")
            Dim keptType As Guid = entriesReader.GetFieldValue(Of Guid)(typeOrdinal)
            Dim keptDate As Date = entriesReader.GetFieldValue(Of Date)(dateOrdinal)
            Dim totalValue As Double = entriesReader.GetFieldValue(Of Double?)(valueOrdinal).GetValueOrDefault(0)
            ' Each later row adds its value to the total and is deleted by its exact type and
            ' timestamp; for values 2, 5 and NULL, the row with 2 is kept, the total becomes 2 + 5
            ' + 0 = 7, and the other two rows are deleted.
            While entriesReader.Read
              totalValue += entriesReader.GetFieldValue(Of Double?)(valueOrdinal).GetValueOrDefault(0)
              Dim duplicateType As Guid = entriesReader.GetFieldValue(Of Guid)(typeOrdinal)
              Dim duplicateDate As Date = entriesReader.GetFieldValue(Of Date)(dateOrdinal)
              Dim deleteCommand As New SqlClient.SqlCommand($"DELETE
                  FROM [Info_Einträge]
                  WHERE 
                    [InfotypUID] = {ToDBString(CObj(duplicateType))} AND
                    [Datum] = {ToDBString(duplicateDate, duplicateDate, EDateConvert.DateAndTime, False, "#"c, True).Replace("#"c, "'"c)}", con)
              deleteCommand.ExecuteNonQuery()
            End While
            ' Matches the kept row by its full original timestamp, which is still valid because
            ' dates are only truncated after all groups are merged.
            Dim updateCommand As New SqlClient.SqlCommand($"UPDATE
                    [Info_Einträge]
                  SET
                    [Wert] = {ToDBString(totalValue)}
                  WHERE 
                    [InfotypUID] = {ToDBString(CObj(keptType))} AND
                    [Datum] = {ToDBString(keptDate, keptDate, EDateConvert.DateAndTime, False, "#"c, True).Replace("#"c, "'"c)}", con)
            updateCommand.ExecuteNonQuery()
          End Using
        End While
      End Using
      ' Runs last: once each type has at most one entry per day, cutting Datum to midnight cannot
      ' give two rows the same type and date.
      Using truncateDatesCommand As New SqlClient.SqlCommand("UPDATE [Info_Einträge]
          SET
            [Datum] = CONVERT(date, [Datum])
          WHERE
            [Datum] <> CONVERT(date, [Datum])", con)
        truncateDatesCommand.ExecuteNonQuery()
      End Using
    End Sub

    ''' <summary>
    ''' Collects one INSERT for each missing UID and sends them all as a single batch. The root
    ''' entry, which has an empty parent, is appended first so that it comes before its children.
    ''' Each child points to the root. If every UID already exists, the builder stays empty and no
    ''' command runs.
    ''' </summary>
    Private Sub AddBeatTeamCustomizationsIfNeccessary(con As SqlClient.SqlConnection)
      Dim currentCustomizations As HashSet(Of Guid) = GetExistingCustomizationObjects(con)
      Dim builder As New StringBuilder
      Dim beatTeamGuid As Guid = New Guid("C62C0101-FAB6-473E-BCE1-5C8BD7925EC0")
      If Not currentCustomizations.Contains(beatTeamGuid) Then
        builder.Append(GetBeatTeamInsertString(beatTeamGuid, Guid.Empty, "Beat Team", 99, 6))
      End If
      Dim dienstPlanGuid As Guid = New Guid("{2B324A49-A275-4EE6-AA6A-C8D3A626A075}")
      If Not currentCustomizations.Contains(dienstPlanGuid) Then
        builder.Append(GetBeatTeamInsertString(dienstPlanGuid, beatTeamGuid, "Dienstplan", 100, 0))
      End If
      Dim mitarbeiterGuid As Guid = New Guid("{1273F427-C4E3-4C7D-A3EE-D3C6FDFA3A68}")
      If Not currentCustomizations.Contains(mitarbeiterGuid) Then
        builder.Append(GetBeatTeamInsertString(mitarbeiterGuid, beatTeamGuid, "Mitarbeiterliste", 101, 1))
      End If
      Dim arbeitsZeitGuid As Guid = New Guid("{2B781A69-5B4E-4E63-9D47-5A4ABAB9C314}")
      If Not currentCustomizations.Contains(arbeitsZeitGuid) Then
        builder.Append(GetBeatTeamInsertString(arbeitsZeitGuid, beatTeamGuid, "Arbeitszeiten", 102, 2))
      End If
      Dim fehlZeitGuid As Guid = New Guid("{90F81F7A-6EF6-4FEC-9246-5149EE507D88}")
      If Not currentCustomizations.Contains(fehlZeitGuid) Then
        builder.Append(GetBeatTeamInsertString(fehlZeitGuid, beatTeamGuid, "Fehlzeiten", 103, 3))
      End If
      Dim zeitKontoGuid As Guid = New Guid("{1F145C9A-98D3-4B15-B5B9-8AE4A2446E40}")
      If Not currentCustomizations.Contains(zeitKontoGuid) Then
        builder.Append(GetBeatTeamInsertString(zeitKontoGuid, beatTeamGuid, "Zeitkonto", 104, 4))
      End If
      Dim wunschbuchGuid As Guid = New Guid("{3EC04ED2-F413-447E-B9FB-6727B4477B27}")
      If Not currentCustomizations.Contains(wunschbuchGuid) Then
        builder.Append(GetBeatTeamInsertString(wunschbuchGuid, beatTeamGuid, "Wunschbuch", 105, 5))
      End If
      Dim nachrichtenGuid As Guid = New Guid("{8BE93D25-4006-46B8-9B90-70C143DE938F}")
      If Not currentCustomizations.Contains(nachrichtenGuid) Then
        builder.Append(GetBeatTeamInsertString(nachrichtenGuid, beatTeamGuid, "Nachrichten", 106, 6))
      End If
      Dim anwesenheitGuid As Guid = New Guid("{A93DA133-DBE4-43ED-A624-97F380CD8349}")
      If Not currentCustomizations.Contains(anwesenheitGuid) Then
        builder.Append(GetBeatTeamInsertString(anwesenheitGuid, beatTeamGuid, "Anwesenheitliste", 107, 7))
      End If
      Dim managerBoardGuid As Guid = New Guid("{1C7DD294-CF5D-4663-927F-81126CB50C32}")
      If Not currentCustomizations.Contains(managerBoardGuid) Then
        builder.Append(GetBeatTeamInsertString(managerBoardGuid, beatTeamGuid, "Manager Board", 108, 8))
      End If
      Dim meetingsPadGuid As Guid = New Guid("{BAE775C0-9363-404F-9BD1-B9DEF98C8953}")
      If Not currentCustomizations.Contains(meetingsPadGuid) Then
        builder.Append(GetBeatTeamInsertString(meetingsPadGuid, beatTeamGuid, "Meetings Pad", 109, 9))
      End If
      Dim eventsPadGuid As Guid = New Guid("{9A6DA3B0-0141-4A58-800A-BAA63BCC5B3C}")
      If Not currentCustomizations.Contains(eventsPadGuid) Then
        builder.Append(GetBeatTeamInsertString(eventsPadGuid, beatTeamGuid, "Events Pad", 110, 10))
      End If
      Dim customerListGuid As Guid = New Guid("{A305EBB2-35F0-4D29-918D-0EEA48D49AC9}")
      If Not currentCustomizations.Contains(customerListGuid) Then
        builder.Append(GetBeatTeamInsertString(customerListGuid, beatTeamGuid, "Kundenliste", 111, 11))
      End If

      If builder.Length > 0 Then
        Using insertCustomizationsCommand As New SqlClient.SqlCommand(builder.ToString(), con)
          insertCustomizationsCommand.ExecuteNonQuery()
        End Using
      End If
    End Sub

    Private Function GetExistingCustomizationObjects(con As SqlClient.SqlConnection) As HashSet(Of Guid)
      Dim query As String = "SELECT CustomizationObjectUID FROM dbo.CustomizationObjects"
      Using cmd As New SqlClient.SqlCommand(query, con)
        ' GetResult maps each row through the lambda, which parses the first column's text as a
        ' Guid; the HashSet collapses duplicates for the membership checks.
        Return New HashSet(Of Guid)(GetResult(cmd, Function(x As DataRow) New Guid(x(0).ToString())))
      End Using
    End Function

    Private Function GetBeatTeamInsertString(uid As Guid, parent As Guid, name As String, id As Integer, sort As Integer) As String
      ' The values are positional, so their order must match the column order of
      ' dbo.CustomizationObjects; id fills two of the columns.
      Return $"INSERT INTO dbo.CustomizationObjects VALUES ('{uid}', '{parent}', 5500, {id}, 3, '{name}', {sort}, {id}, NULL, NULL, NULL, 1, 0);"
    End Function

  End Class
End Namespace
