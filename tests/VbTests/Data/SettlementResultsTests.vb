Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements
Imports Repositories.Settlements
Imports Xunit

Namespace DataTests
    ''' <summary>Settlement results and their worktimes through 012's settlements unit of work on MariaDB.</summary>
    Public Class SettlementResultsTests
        ''' <summary>
        ''' The result is written through one unit of work and read back through a second one, so
        ''' every assertion checks what SaveChanges stored and not the objects added in memory.
        ''' </summary>
        <Fact>
        Public Sub ResultIsReadWithTheWorktimesItWasCalculatedFrom()
            ' Fresh GUIDs keep this test's rows apart; GetResults filters by batchId, so Single()
            ' finds only the result saved here.
            Dim batchId = Guid.NewGuid(), workplaceId = Guid.NewGuid(), businessId = Guid.NewGuid()
            Dim model As New FST_Abrechnungsmodelle With {.AbrechnungsmodellUID = Guid.NewGuid(), .Bezeichnung = "Sonntagszuschlag", .Kürzel = "SO"}
            ' The rounded start and end set here come back as TimeStart and TimeEnd of the used
            ' worktime, and GerundetStd and Pausendauer come back as WorkedHours and Break.
            Dim time As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = Guid.NewGuid(), .ArbeitsplatzUID = workplaceId, .Buchungsdatum = #2031-06-01#,
                .ErfasstVon = #2031-06-01 10:00:00#, .GerundetVon = #2031-06-01 10:00:00#, .GerundetBis = #2031-06-01 16:00:00#, .GerundetStd = 6, .Pausendauer = 0.5, .Status = 3}
            ' The workplace row ties the time to businessId, which the worktime repository reports
            ' as BusinessId.
            Store(model, time, New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .Bezeichnung = "Bar", .Kürzel = "BA"})
            Dim settlements As New SettlementsUnitOfWork(Contexts.ContextFactory)
            ' ModelId points at the stored settlement model, so the loaded result can report that
            ' model's Bezeichnung as ModelName.
            Dim result As New ModelResult With {.ResultId = Guid.NewGuid(), .BatchId = batchId, .EmploymentId = time.BeschäftigungUID, .ModelId = model.AbrechnungsmodellUID, .Value = 6D, .Factor = 1, .CostcenterId = 4100, .CostUnitId = "KT7"}
            ' The worktime is linked to the result by its ZeitUID and saved together with the
            ' result.
            result.UsedWorktimes.Add(New WorktimeResult With {.TimeId = time.ZeitUID, .Value = 6D})
            settlements.ModelResults.Add(result)
            settlements.SaveChanges()

            ' A separate unit of work, so nothing tracked by the first one can answer these reads.
            Dim again As New SettlementsUnitOfWork(Contexts.ContextFactory)
            Dim loaded = again.ModelResults.GetResults(batchId).Single()
            Assert.Equal("Sonntagszuschlag", loaded.ModelName)
            Assert.Equal((4100, "KT7"), (loaded.CostcenterId, loaded.CostUnitId))
            Dim usedTime = loaded.UsedWorktimes.Single()
            Assert.Equal({#2031-06-01 10:00:00#, #2031-06-01 16:00:00#}, {usedTime.TimeStart, usedTime.TimeEnd})
            Assert.Equal(6D, usedTime.Value)

            Dim worktime = again.Worktimes.GetWorktime(time.ZeitUID)
            Assert.Equal(businessId, worktime.BusinessId)
            ' WorkedHours is the stored rounded 6 hours, not 6 minus the 0.5 break, which is
            ' reported apart as Break.
            Assert.Equal({6.0, 0.5}, {worktime.WorkedHours, worktime.Break})
        End Sub
    End Class
End Namespace
