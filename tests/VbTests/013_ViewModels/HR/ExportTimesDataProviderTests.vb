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

        <Fact>
        Public Sub GetExportData_GivesTheBookedTimesOfThePeriod_WithTheirWorkplaceAndEmployee()
            Dim contextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
            Dim day = New Date(2095, 3, 1).AddDays(New Random().Next(3000))
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid, .Name = "Berger", .Vorname = "Anna", .Rufname = "Anni"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid, .BeschäftigungId = New Random().Next(100000, 999999), .MitarbeiterUID = employee.MitarbeiterUID, .Bezeichnung = "Service"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid, .ArbeitsplatzId = 7, .Bezeichnung = "Theke", .Kürzel = "TH"}
            Using context = contextFactory()
                context.ADRSet.Add(employee)
                context.ADR_BeschäftigungenSet.Add(employment)
                context.FST_ArbeitsplätzeSet.Add(workplace)
                For Each entry In {(day, 0, False), (day, 21, False), (day, 0, True), (day.AddDays(2), 0, False)}
                    context.ADR_ZeitenSet.Add(New ADR_Zeiten With {.ZeitUID = Guid.NewGuid, .BeschäftigungUID = employment.BeschäftigungUID, .ArbeitsplatzUID = workplace.ArbeitsplatzUID,
                        .Buchungsdatum = entry.Item1, .ErfasstVon = entry.Item1.AddHours(8), .ErfasstBis = entry.Item1.AddHours(16), .GerundetStd = 8, .Pausendauer = 0.5,
                        .Einsatztyp = entry.Item2, .Storno = entry.Item3, .StatusDate = day, .Erstellt = day, .Geändert = day})
                Next
                context.SaveChanges()
            End Using
            Dim definition As New Export With {.Type = ExportTypes.Times}
            definition.AddFields({TimeFields.EmployeeLastName, TimeFields.WorkplaceName, TimeFields.HoursNetto, TimeFields.DepartmentName})

            Dim rows = New ExportTimesDataProvider(contextFactory, day, day.AddDays(1)).GetExportData(definition, Nothing)

            Assert.Equal({"Berger", "Theke", 7.5.ToString(), Nothing}, rows.Single())
        End Sub

    End Class
End Namespace
