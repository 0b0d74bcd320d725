Imports Lorvator.DataModels.HumanResources
Imports Models.Events
Imports Repositories.EnterWorktimes
Imports Repositories.Events
Imports Repositories.Reports.Settlements
Imports Xunit

Namespace DataTests
    ''' <summary>The units of work that enter worktimes and print the work proof, on MariaDB.</summary>
    Public Class WorkProofTests
        <Fact>
        Public Sub EventTimeIsEnteredAndItsSettlementResultIsInTheWorkProof()
            ' batchId groups the settlement result stored later, and workplaceId ties the time to
            ' a workplace of the event's business.
            Dim batchId = Guid.NewGuid(), workplaceId = Guid.NewGuid()
            Dim concert As New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Konzert", .EventStart = #2031-12-06#, .EventEnd = #2031-12-06#}
            Dim events As New EventsRepository(Contexts.ContextFactory)
            events.Add(concert)
            ' The event is saved through its repository, while the model, time and workplace rows
            ' are stored directly.
            Save(AddressOf events.SaveChanges)
            Dim model As New FST_Abrechnungsmodelle With {.AbrechnungsmodellUID = Guid.NewGuid(), .Bezeichnung = "Abendzuschlag", .Kürzel = "AZ"}
            ' The time belongs to the concert and books 5 rounded hours, from 18:00 to 23:00.
            Dim time As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = Guid.NewGuid(), .ArbeitsplatzUID = workplaceId, .VeranstaltungUID = concert.EventUID,
                .Buchungsdatum = #2031-12-06#, .ErfasstVon = #2031-12-06 18:00:00#, .GerundetVon = #2031-12-06 18:00:00#, .GerundetBis = #2031-12-06 23:00:00#, .GerundetStd = 5}
            Store(model, time, New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = concert.BusinessId, .Bezeichnung = "Bühne", .Kürzel = "BÜ"})

            Dim entering As New EnterWorktimesUnitOfWork(Contexts.ContextFactory)
            Assert.Equal("Konzert", entering.Events.GetListEvent(concert.EventUID).Name)
            Dim entered = entering.Worktimes.GetEventWorktimes(concert.EventUID).Single()
            Assert.Equal(time.ZeitUID, entered.TimeUID)
            ' An edited time is listed once, as its edited copy.
            entering.Worktimes.MarkAsChanged(entered)
            ' Assert.Same checks reference identity, so the second listing returns the marked
            ' instance itself rather than a fresh copy from the database.
            Assert.Same(entered, entering.Worktimes.GetEventWorktimes(concert.EventUID).Single())

            Dim resultId = Guid.NewGuid()
            ' The result of 5 for the evening model is tied to the time through a source row of
            ' type Arbeitszeit whose QuellUID is the time's id.
            Store(New Abrechnungen With {.AbrechnungUID = resultId, .LaufUID = batchId, .BeschäftigungUID = time.BeschäftigungUID, .ModellUID = model.AbrechnungsmodellUID, .Wert = 5D},
                  New Abrechnungsquellen With {.ZuweisungUID = Guid.NewGuid(), .AbrechnungUID = resultId, .QuellenTyp = HumanResourcesEnums.AbrechnungsmodellDatenquellen.Arbeitszeit, .QuellUID = time.ZeitUID, .Wert = 5D})
            ' GetResults reads by batch id. Its single result names its model and lists the time
            ' it used.
            Dim proofResult = New WorkProofUnitOfWork(Contexts.ContextFactory).ModelResults.GetResults(batchId).Single()
            Assert.Equal("Abendzuschlag", proofResult.ModelName)
            ' 5.0 equals GerundetStd and both Wert fields, so this assertion does not tell which
            ' of them TimeHours is read from.
            Assert.Equal(5.0, proofResult.UsedWorktimes.Single().TimeHours)
        End Sub
    End Class
End Namespace
