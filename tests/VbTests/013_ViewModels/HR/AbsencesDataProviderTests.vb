Imports GLExports
Imports GLExports.Absences
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Exports
Imports Xunit

Namespace ViewModelsHR
    ''' <summary>
    ''' The absences export on the suite's MariaDB (services/10-mariadb.sh, 20-schema.sh).
    ''' </summary>
    Public Class AbsencesDataProviderTests

        <Fact>
        Public Sub GetExportData_GivesOneRowPerAbsenceOfThePeriod_InTheDefinitionsFieldOrder()
            ' Each call opens a new context on the suite's database, so the provider can open its
            ' own contexts through the same factory.
            Dim contextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
            ' A random day among 3000 far-future days keeps repeated runs from colliding on the
            ' same dates.
            Dim day = New Date(2093, 5, 11).AddDays(New Random().Next(3000))
            ' The random employment id is exported in column 0 and distinguishes this run's
            ' absences from others.
            Dim employmentId = New Random().Next(100000, 999999)
            Dim reason As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid, .Bezeichnung = "Krank", .Kürzel = "K", .Fehltag = 1}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid, .BeschäftigungId = employmentId, .Bezeichnung = "Service"}
            Using context = contextFactory()
                context.FST_FehlgründeSet.Add(reason)
                context.ADR_BeschäftigungenSet.Add(employment)
                ' There are three absences: one on the day with status 0, one on the next day with
                ' status -1, and one on the day before. The period below covers the day and the
                ' day after, and a single row is expected, so both the status -1 absence and the
                ' one before the period are left out.
                For Each entry In {(day, 0), (day.AddDays(1), -1), (day.AddDays(-1), 0)}
                    context.ADR_FehlzeitenSet.Add(New ADR_Fehlzeiten With {.FehlzeitUID = Guid.NewGuid, .BeschäftigungUID = employment.BeschäftigungUID, .FehlgrundUID = reason.FehlgrundUID,
                        .StartDatum = entry.Item1, .EndeDatum = entry.Item1, .StartZeit = New TimeSpan(8, 0, 0), .EndeZeit = New TimeSpan(12, 30, 0), .Angefragt = entry.Item1, .Status = entry.Item2})
                Next
                context.SaveChanges()
            End Using
            Dim definition As New Export With {.Type = ExportTypes.Absences}
            ' Each row returns these fields in this order; the absence from 08:00 to 12:30 gives
            ' 4.5 absence hours.
            definition.AddFields({AbsenceFields.EmployeeId, AbsenceFields.ReasonShortName, AbsenceFields.AbsenceHours, AbsenceFields.AbsenceDays})
            Dim progress As New List(Of Integer)

            ' The callback records only the running count of finished rows.
            Dim rows = New AbsencesDataProvider(contextFactory, day, day.AddDays(1)).GetExportData(definition, Sub(s, done, total) progress.Add(done))

            ' The employment's rows alone: an earlier run's absences may fall on the same day of a database kept between runs.
            Assert.Equal({employmentId.ToString(), "K", 4.5.ToString(), 1.0.ToString()}, rows.Single(Function(r) r(0) = employmentId.ToString()))
            ' Progress is reported once per row, with done counting 1, 2 and so on up to the row
            ' count.
            Assert.Equal(Enumerable.Range(1, rows.Count), progress)
        End Sub

    End Class
End Namespace
