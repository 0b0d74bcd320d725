Imports DatabaseCommands.Plans
Imports DatabaseCommands.Sales
Imports DatabaseCommands.Worktimes
Imports Lorvator.DataModels.HumanResources
Imports Models.Plans.Validation
Imports Xunit

Namespace DatabaseCommands
    ''' <summary>
    ''' 002's plan and sales commands on the suite's MariaDB: rows written through 009's Entities,
    ''' the commands read them through the SQL Server stand-in or EF.
    ''' </summary>
    Public Class PlansAndSalesCommandsTests
        ''' <summary>
        ''' This is the same context factory as in EntityCommandsTests, kept private here.
        ''' </summary>
        Private Shared Function NewContext() As Entities
            Return New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())
        End Function

        ''' <summary>
        ''' This is a plain holder for the fields the overlap check reads. Tests set only some of
        ''' them, and the rest keep Guid.Empty, Nothing or 0.
        ''' </summary>
        Private Class SourcePlan
            Implements IPlanValidationSource
            Public Property PlanId As Guid Implements IPlanValidationSource.PlanId
            Public Property EmploymentId As Guid Implements IPlanValidationSource.EmploymentId
            Public Property ActivityId As Guid Implements IPlanValidationSource.ActivityId
            Public Property BusinessId As Guid Implements IPlanValidationSource.BusinessId
            Public Property DepartmentId As Guid Implements IPlanValidationSource.DepartmentId
            Public Property WorkplaceId As Guid Implements IPlanValidationSource.WorkplaceId
            Public Property Day As Date Implements IPlanValidationSource.Day
            Public Property From As Date? Implements IPlanValidationSource.From
            Public Property Until As Date? Implements IPlanValidationSource.Until
            Public Property Hours As Double Implements IPlanValidationSource.Hours
            Public Property Break As Double Implements IPlanValidationSource.Break
        End Class

        Private Shared Function StoredPlan(id As Guid, employment As Guid, workplace As Guid, day As Date, fromHour As Integer, untilHour As Integer) As Pläne
            ' Von and Bis are whole hours on the day, and Stunden is their difference. For
            ' example, 12 and 16 give Von 12:00, Bis 16:00 and Stunden 4.
            Return New Pläne With {.PlanUID = id, .BeschäftigungUID = employment, .ArbeitsplatzUID = workplace, .Buchungsdatum = day,
                                   .Von = day.AddHours(fromHour), .Bis = day.AddHours(untilHour), .Stunden = untilHour - fromHour,
                                   .Erstellt = day, .Geändert = day}
        End Function

        <Fact>
        Public Sub StoredPlansOfTheEmploymentOverlapTheSourcePlan()
            Dim employment = Guid.NewGuid()
            Dim workplace = Guid.NewGuid()
            Dim overlapping = Guid.NewGuid()
            Dim touching = Guid.NewGuid()
            Dim day = New Date(2026, 4, 6)
            Using context = NewContext()
                ' Both stored plans point at this workplace row.
                context.FST_ArbeitsplätzeSet.Add(New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplace, .BetriebUID = Guid.NewGuid(), .AbteilungUID = Guid.NewGuid()})
                context.PläneSet.Add(StoredPlan(overlapping, employment, workplace, day, 12, 16))
                ' The two stored plans cover 12–16 and 6–8. The source plan below covers 8–14.
                context.PläneSet.Add(StoredPlan(touching, employment, workplace, day, 6, 8))
                context.SaveChanges()
            End Using
            ' Cleanup runs in Finally so the rows go even when an assertion fails. The rows are
            ' found by the new employment and workplace ids.
            Try
                Dim source As New SourcePlan With {.PlanId = Guid.NewGuid(), .EmploymentId = employment, .Day = day,
                                                   .From = day.AddHours(8), .Until = day.AddHours(14)}
                ' The source plan's id is new, so it is not among the stored plans and is compared
                ' against them.
                Dim result = New GetPlanOverlappingsCommand(AddressOf NewContext).GetOverlappings({source}, day, day.AddDays(1)).Single()

                Assert.Equal(source.PlanId, result.PlanId)
                ' The 12–16 plan covers 12–14, the end of the source's 8–14.
                Assert.True(result.IsEndOverlapping)
                ' The 6–8 plan ends exactly at 8:00, when the source starts. That is expected not
                ' to count as an overlap.
                Assert.False(result.IsStartOverlapping)
                Assert.Equal(overlapping, result.Overlappings.Single().OverlappingPlanId)
            Finally
                Using context = NewContext()
                    context.PläneSet.RemoveRange(context.PläneSet.Where(Function(x) x.BeschäftigungUID = employment))
                    context.FST_ArbeitsplätzeSet.RemoveRange(context.FST_ArbeitsplätzeSet.Where(Function(x) x.ArbeitsplatzUID = workplace))
                    context.SaveChanges()
                End Using
            End Try
        End Sub

        <Fact>
        Public Sub APlanOverlapsAnOpenEndedPlanThatStartsInsideIt()
            Dim employment = Guid.NewGuid()
            Dim day = New Date(2026, 4, 6)
            Dim closed As New SourcePlan With {.PlanId = Guid.NewGuid(), .EmploymentId = employment, .From = day.AddHours(8), .Until = day.AddHours(14)}
            Dim openEnded As New SourcePlan With {.PlanId = Guid.NewGuid(), .EmploymentId = employment, .From = day.AddHours(10)}

            ' No rows are stored. The two in-memory plans are compared with each other, with
            ' Nothing passed for the second argument.
            Dim result = New GetPlanOverlappingsCommand(AddressOf NewContext).GetOverlappings({closed, openEnded}, Nothing)

            Assert.True(result.Single(Function(r) r.PlanId = closed.PlanId).IsEndOverlapping)
            ' The open-ended plan starts at 10:00, inside 8–14. The closed plan's end is
            ' overlapped, and so is the open-ended plan's start.
            Assert.True(result.Single(Function(r) r.PlanId = openEnded.PlanId).IsStartOverlapping)
        End Sub

        <Fact>
        Public Sub PlanWithASwapIsNotDeletable()
            Dim swapped = Guid.NewGuid()
            Using context = NewContext()
                ' Only a swap history row is stored for the plan id. No Pläne row is needed for
                ' the check to refuse it.
                context.TauschHistorieSet.Add(New TauschHistorie With {.TauschUID = Guid.NewGuid(), .PlanUID = swapped, .FreigabeZeit = Date.Today})
                context.SaveChanges()
            End Using
            Try
                ' This command takes a connection-string function rather than the context factory.
                Dim command As New CheckIfPlanIsDeletableCommand(AddressOf ServiceSettings.SqlServerConnectionString)
                ' A plan id with no swap is deletable.
                Assert.True(command.IsPlanDeletable(Guid.NewGuid()))
                Assert.False(command.IsPlanDeletable(swapped))
            Finally
                Using context = NewContext()
                    context.TauschHistorieSet.RemoveRange(context.TauschHistorieSet.Where(Function(x) x.PlanUID = swapped))
                    context.SaveChanges()
                End Using
            End Try
        End Sub

        <Fact>
        Public Async Function SoldArticlesGroupsAndWaitersAreNotDeletable() As Task
            ' A random stock id makes a clash with sales rows from other runs unlikely. The single
            ' row below uses waiter 7, article 8, article group 9 and main group 10.
            Dim stock = New Random().Next(100000, 900000)
            Dim id = Guid.NewGuid()
            Using context = NewContext()
                context.ZeitraumUmsätzeSet.Add(New ZeitraumUmsätze With {.ZeitraumUmsatzUID = id, .BestandId = stock, .BedienerId = 7,
                    .ArtikelId = 8, .WarengruppeId = 9, .HauptgruppeId = 10, .Buchungsdatum = Date.Today, .Zeitpunkt = Date.Now, .ImportZeitpunkt = Date.Now})
                context.SaveChanges()
            End Using
            Try
                Dim connection As Func(Of String) = AddressOf ServiceSettings.SqlServerConnectionString
                Assert.False(Await New CheckWaiterDeletabilityCommand(connection).IsWaiterDeletableAsync(stock, 7))
                ' Waiter 8 has no sales even though article 8 does. The waiter check only matches
                ' the waiter column.
                Assert.True(Await New CheckWaiterDeletabilityCommand(connection).IsWaiterDeletableAsync(stock, 8))
                Assert.False(Await New CheckArticleDeletabilityCommand(connection).IsArticleDeletableAsync(stock, 8))
                Assert.False(Await New CheckArticleGroupDeletabilityCommand(connection).IsArticleGroupDeletableAsync(stock, 9))
                Assert.False(Await New CheckMainGroupDeletabilityCommand(connection).IsMainGroupDeletableAsync(stock, 10))
                ' The same main group in another stock is deletable, so each check is limited to
                ' its stock.
                Assert.True(Await New CheckMainGroupDeletabilityCommand(connection).IsMainGroupDeletableAsync(stock + 1, 10))
            Finally
                Using context = NewContext()
                    context.ZeitraumUmsätzeSet.RemoveRange(context.ZeitraumUmsätzeSet.Where(Function(x) x.ZeitraumUmsatzUID = id))
                    context.SaveChanges()
                End Using
            End Try
        End Function

        <Fact>
        Public Sub PerformanceAdaptionGathersAnEmploymentsWorktimesWithTheirPerformances()
            Dim employee = Guid.NewGuid(), employment = Guid.NewGuid(), workplace = Guid.NewGuid(), activity = Guid.NewGuid()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid(), time = Guid.NewGuid(), type = Guid.NewGuid()
            Dim day = New Date(2026, 5, 4)
            Using context = NewContext()
                context.ADRSet.Add(New ADR With {.MitarbeiterUID = employee, .Rufname = "Anna", .Suchcode = 4711})
                context.ADR_BeschäftigungenSet.Add(New ADR_Beschäftigungen With {.BeschäftigungUID = employment, .MitarbeiterUID = employee})
                context.FST_ArbeitsplätzeSet.Add(New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplace, .BetriebUID = business, .AbteilungUID = department, .Bezeichnung = "Bar"})
                context.FST_TätigkeitenSet.Add(New FST_Tätigkeiten With {.TätigkeitUID = activity, .Bezeichnung = "Service"})
                context.TypenSet.Add(New Typen With {.TypUID = type, .Bezeichnung = "Cocktails"})
                context.ADR_ZeitenSet.Add(New ADR_Zeiten With {.ZeitUID = time, .BeschäftigungUID = employment, .Buchungsdatum = day,
                    .ArbeitsplatzUID = workplace, .TätigkeitUID = activity, .GerundetVon = day.AddHours(8), .GerundetBis = day.AddHours(16),
                    .GerundetStd = 8, .Pausendauer = 0.5})
                context.ADR_Zeiten_LeistungenSet.Add(New ADR_Zeiten_Leistungen With {.LeistungUID = Guid.NewGuid(), .ZeitUID = time, .LeistungstypUID = type, .Anzahl = 3, .Faktor = 1})
                context.SaveChanges()
            End Using
            Try
                ' The business and department lists and the single-day range pick out this
                ' employment's one time row. The result is expected to hold exactly one entry.
                Dim result = New GetPerformanceAdaptionDataCommand(AddressOf NewContext).GetCalculationData({business}, {department}, day, day).Single()

                Assert.Equal("Anna", result.Nickname)
                Assert.Equal(8.0, result.WorkedHours)
                ' Performances is expected to be 1 while Anzahl is 3 and Faktor is 1. So it is not
                ' Anzahl × Faktor.
                Assert.Equal(1, result.Performances)
                Assert.Equal(7.5, result.Worktimes.Single().NettoHours)
                Assert.Equal("Cocktails", result.Worktimes.Single().Performances.Single().TypeName)
            Finally
                ' Every row the test added is removed by its new id.
                Using context = NewContext()
                    context.ADR_Zeiten_LeistungenSet.RemoveRange(context.ADR_Zeiten_LeistungenSet.Where(Function(x) x.ZeitUID = time))
                    context.ADR_ZeitenSet.RemoveRange(context.ADR_ZeitenSet.Where(Function(x) x.ZeitUID = time))
                    context.TypenSet.RemoveRange(context.TypenSet.Where(Function(x) x.TypUID = type))
                    context.FST_TätigkeitenSet.RemoveRange(context.FST_TätigkeitenSet.Where(Function(x) x.TätigkeitUID = activity))
                    context.FST_ArbeitsplätzeSet.RemoveRange(context.FST_ArbeitsplätzeSet.Where(Function(x) x.ArbeitsplatzUID = workplace))
                    context.ADR_BeschäftigungenSet.RemoveRange(context.ADR_BeschäftigungenSet.Where(Function(x) x.BeschäftigungUID = employment))
                    context.ADRSet.RemoveRange(context.ADRSet.Where(Function(x) x.MitarbeiterUID = employee))
                    context.SaveChanges()
                End Using
            End Try
        End Sub
    End Class
End Namespace
