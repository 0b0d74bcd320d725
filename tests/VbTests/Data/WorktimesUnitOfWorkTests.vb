Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes.CorrectionRequests
Imports Repositories.Worktimes
Imports Xunit

Namespace DataTests
    ''' <summary>Stamping models and correction requests through 012's worktimes unit of work on MariaDB.</summary>
    Public Class WorktimesUnitOfWorkTests
        <Fact>
        Public Sub CorrectionRequestIsApprovedAndStaysOutOfTheWorktimes()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid()
            ' The model's Mindestpausendauer of 30 is what GetEmploymentStampingmodel returns as
            ' MinimumBreak for the employment linked through StempelmodellUID.
            Dim model As New FST_Stempelmodelle With {.StempelmodellUID = Guid.NewGuid(), .Bezeichnung = "Gastronomie", .Kürzel = "GA", .Mindestpausendauer = 30}
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Eva", .Name = "Süd", .Rufname = "Evi", .Kürzel = "ES"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#, .StempelmodellUID = model.StempelmodellUID}
            ' This time row has Einsatztyp CorrectMissingWorktime. CorrectionRequests lists it,
            ' while Worktimes does not list it for the same employment and month.
            Dim request As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .ArbeitsplatzUID = workplaceId, .Buchungsdatum = #2031-07-03#,
                .ErfasstVon = #2031-07-03 09:00:00#, .GerundetVon = #2031-07-03 09:00:00#, .GerundetBis = #2031-07-03 13:00:00#, .Einsatztyp = CorrectionRequestType.CorrectMissingWorktime, .Notiz = "Stempeln vergessen"}
            Store(model, employee, employment, request,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Café", .Kürzel = "CA"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Theke", .Kürzel = "TH"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Tresen", .Kürzel = "TR"})

            Dim question As New Posts With {.PostUID = Guid.NewGuid()}
            ' The question has one reply whose RootUID and ParentUID point at it. It is linked to
            ' the request through PostZeiten and has a read mark for the employment. That gives 2
            ' posts in all, and 1 unread: the reply has no read mark.
            Store(question, New Posts With {.PostUID = Guid.NewGuid(), .RootUID = question.PostUID, .ParentUID = question.PostUID},
                  New PostZeiten With {.ZuweisungUID = Guid.NewGuid(), .PostUID = question.PostUID, .ZeitUID = request.ZeitUID},
                  New PostLesevermerke With {.LesevermerkUID = Guid.NewGuid(), .PostUID = question.PostUID, .EmpfängerUID = employment.BeschäftigungUID, .GelesenAm = #2031-07-04#})

            Dim worktimes As New WorktimesUnitOfWork(Contexts.ContextFactory)
            Assert.Equal(30, worktimes.StampingModels.GetEmploymentStampingmodel(employment.BeschäftigungUID).MinimumBreak)
            ' Filtering by workplace, request type, employment and July finds exactly this
            ' request.
            Dim found = worktimes.CorrectionRequests.GetCorrectionRequests({workplaceId}, {CorrectionRequestType.CorrectMissingWorktime}, employment.BeschäftigungUID, #2031-07-01#, #2031-07-31#).Single()
            Assert.Equal({"Evi", "Tresen", "Stempeln vergessen"}, {found.EmploymentNickname, found.WorkplaceName, found.Note})
            Assert.Equal({2, 1}, {found.AllPostsCount, found.UnreadPostsCount})
            ' The employment has no regular worktimes in July, although its correction request
            ' falls on 3 July.
            Assert.Empty(worktimes.Worktimes.GetWorktimes({employment.BeschäftigungUID}, #2031-07-01#, #2031-07-31#))

            ' Approval is a state change on the found request, marked as changed and saved through
            ' the unit of work.
            found.State = HumanResourcesEnums.ZeitenStatusEinsatz.Korrekturgenehmigt
            worktimes.CorrectionRequests.MarkAsChanged(found)
            worktimes.SaveChanges()
            Assert.Equal(HumanResourcesEnums.ZeitenStatusEinsatz.Korrekturgenehmigt,
                         New WorktimesUnitOfWork(Contexts.ContextFactory).CorrectionRequests.GetCorrectionRequests({workplaceId}, {CorrectionRequestType.CorrectMissingWorktime}, Guid.Empty, #2031-07-01#, #2031-07-31#).Single().State)
        End Sub
    End Class
End Namespace
