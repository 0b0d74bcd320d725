Imports System.IO
Imports GLExports
Imports GLExports.Times
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Exports
Imports Xunit

Namespace ViewModelsHR
    ''' <summary>
    ''' The times export on the suite's MariaDB (services/10-mariadb.sh, 20-schema.sh).
    ''' </summary>
    Public Class ExportTimesDataProviderTests

        ''' <summary>
        ''' Each call opens a new context on the suite's database; the providers and the view model
        ''' receive this factory rather than a context.
        ''' </summary>
        Private Shared ReadOnly ContextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())

        ''' <summary>
        ''' This definitions source stores nothing: the view model starts without exports, and
        ''' saving or deleting has no effect.
        ''' </summary>
        Private Class NoStoredDefinitions
            Implements IExportDefinitionsDataSource
            Public Sub DeleteExportDefinitions(exports As IEnumerable(Of Export)) Implements IExportDefinitionsDataSource.DeleteExportDefinitions
            End Sub
            Public Function GetExportDefinitions() As IEnumerable(Of Export) Implements IExportDefinitionsDataSource.GetExportDefinitions
                Return New Export() {}
            End Function
            Public Sub SaveExportDefinitions(exports As IEnumerable(Of Export)) Implements IExportDefinitionsDataSource.SaveExportDefinitions
            End Sub
        End Class

        ''' <summary>Books one 08:00-16:00 time of a new employee at the workplace Theke on each given day and returns the employee's name.</summary>
        Private Shared Function StoreTimes(ParamArray entries As (Day As Date, Type As Integer, Cancelled As Boolean)()) As String
            ' A random suffix on the last name lets the export rows of this employee be told apart
            ' from those of earlier runs.
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid, .Name = "Berger" & New Random().Next(100000), .Vorname = "Anna", .Rufname = "Anni"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid, .BeschäftigungId = New Random().Next(100000, 999999), .MitarbeiterUID = employee.MitarbeiterUID, .Bezeichnung = "Service"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid, .ArbeitsplatzId = 7, .Bezeichnung = "Theke", .Kürzel = "TH"}
            Using context = ContextFactory()
                context.ADRSet.Add(employee)
                context.ADR_BeschäftigungenSet.Add(employment)
                context.FST_ArbeitsplätzeSet.Add(workplace)
                For Each entry In entries
                    ' Each time runs from 08:00 to 16:00 with 8 rounded hours and a half-hour
                    ' break, and takes its booking date, type and cancellation flag from the
                    ' entry.
                    context.ADR_ZeitenSet.Add(New ADR_Zeiten With {.ZeitUID = Guid.NewGuid, .BeschäftigungUID = employment.BeschäftigungUID, .ArbeitsplatzUID = workplace.ArbeitsplatzUID,
                        .Buchungsdatum = entry.Day, .ErfasstVon = entry.Day.AddHours(8), .ErfasstBis = entry.Day.AddHours(16), .GerundetStd = 8, .Pausendauer = 0.5,
                        .Einsatztyp = entry.Type, .Storno = entry.Cancelled, .StatusDate = entry.Day, .Erstellt = entry.Day, .Geändert = entry.Day})
                Next
                context.SaveChanges()
            End Using
            Return employee.Name
        End Function

        <Fact>
        Public Sub GetExportData_GivesTheBookedTimesOfThePeriod_WithTheirWorkplaceAndEmployee()
            Dim day = New Date(2095, 3, 1).AddDays(New Random().Next(3000))
            ' There are four times: a plain one on the day, one of type 21, a cancelled one, and
            ' one two days later that falls outside the period below. The single expected row
            ' shows that only the plain one is exported.
            Dim name = StoreTimes((day, 0, False), (day, 21, False), (day, 0, True), (day.AddDays(2), 0, False))
            Dim definition As New Export With {.Type = ExportTypes.Times}
            ' HoursNetto is the 8 rounded hours less the 0.5 break, giving 7.5; no department is
            ' stored, so that column comes back as Nothing.
            definition.AddFields({TimeFields.EmployeeLastName, TimeFields.WorkplaceName, TimeFields.HoursNetto, TimeFields.DepartmentName})

            ' Nothing is accepted as the progress callback here.
            Dim rows = New ExportTimesDataProvider(ContextFactory, day, day.AddDays(1)).GetExportData(definition, Nothing)

            ' The employee's rows alone: an earlier run's times may fall on the same day of a database kept between runs.
            Assert.Equal({name, "Theke", 7.5.ToString(), Nothing}, rows.Single(Function(r) r(0) = name))
        End Sub

        <Fact>
        Public Async Function ExportAsync_WritesTheNewExportsTimesOfTheComingWeekIntoACsvFileBesideItsDefinition() As Task
            ' A time for tomorrow, which the new export's default period is expected to cover.
            Dim name = StoreTimes((Date.Today.AddDays(1), 0, False))
            Dim exports As New ExportDefinitionsViewModel(ContextFactory, New NoStoredDefinitions(), Nothing, Nothing, Nothing, Nothing)
            exports.CreateNewExport()
            ' The CSV is written beside this definition file, with the same name and a .csv
            ' extension.
            exports.ExportDefinitionFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".json")
            exports.SelectedExport.AddFields({TimeFields.EmployeeLastName, TimeFields.Day, TimeFields.Break})

            Await exports.ExportAsync()

            Dim file = Path.ChangeExtension(exports.ExportDefinitionFile, ".csv")
            ' Columns are separated by semicolons, and the date and the break are formatted in the
            ' current culture, just as the interpolated string formats them.
            Assert.Contains($"{name};{Date.Today.AddDays(1).ToShortDateString()};{0.5}", IO.File.ReadAllLines(file))
            ' Only the CSV is removed; it was written into the temp folder.
            IO.File.Delete(file)
        End Function

    End Class
End Namespace
