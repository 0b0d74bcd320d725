Imports System.Configuration
Imports Lorvator.DataModels.HumanResources
Imports Repositories.Support
Imports ViewModels.Services
Imports ViewModels.Support
Imports Xunit

Namespace DataTests
    ''' <summary>013's support manager on 012's support unit of work on MariaDB.</summary>
    Public Class SupportManagerOnMariaDbTests
        <Fact>
        Public Async Function InitializeListsTheEntriesOfTheUsersBusinessAndDepartmentWithTheUsersName() As Task
            ' The manager also opens a context by the program's connection name.
            If ConfigurationManager.ConnectionStrings("Entities") Is Nothing Then
                ConfigurationManager.ConnectionStrings.Add(New ConnectionStringSettings("Entities", DataModelsHumanResources.EntitiesTests.ConnectionString(), "System.Data.EntityClient"))
            End If
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Jana", .Kürzel = "JA"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId}
            Dim project As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Hotline"}
            Dim entry As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Drucker", .Art = HumanResourcesEnums.TaskArten.Support, .ErstelltAm = Date.Today.AddDays(-1),
                .BetriebUID = businessId, .AbteilungUID = departmentId, .ProjektUID = project.ProjektUID, .ErstellerUID = employment.BeschäftigungUID}
            Store(employee, employment, project, entry, New ADR_Fotos With {.MitarbeiterUID = employee.MitarbeiterUID},
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Zentrale"}, New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Service"})
            Dim enumNames As New GermanEnumNamesService()
            Dim manager As New SupportManagerViewModel(Contexts.ContextFactory, New Rethrowing(), enumNames, New SupportEntryUnitOfWork(Contexts.ContextFactory, enumNames),
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                employment.BeschäftigungUID, HumanResourcesEnums.Sichtbarkeitslevel.Jeder, {businessId}, {departmentId})

            Await manager.InitializeAsync()
            Assert.Equal(businessId, manager.FilterBusinesses.Single().Value)
            Assert.Equal(entry.TaskUID, manager.SupportEntrys.Single().TaskUID)
            Assert.Equal("Support (Jana)", manager.HeaderText)
        End Function
    End Class
End Namespace
