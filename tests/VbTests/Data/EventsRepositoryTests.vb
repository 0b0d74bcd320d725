Imports Lorvator.DataModels.HumanResources
Imports Models.Events
Imports Models.Events.Search
Imports Repositories.Events
Imports Xunit

Namespace DataTests
    ''' <summary>Events, their members and their search through 012's events repositories on MariaDB.</summary>
    Public Class EventsRepositoryTests
        ''' <summary>
        ''' Round-trips events and event members through EventsRepository and MembersRepository
        ''' against the database, reading each result back through a new repository built from
        ''' Contexts.ContextFactory once the write has been saved. NewEvent builds one fixed event
        ''' under the business it is given: 10 to 12 March 2031, starting at 18:00, preparation from
        ''' 8 March, company visibility. The first test checks which date windows and flags find
        ''' that event, and that deleting it hides it. The second ties an event to a business
        ''' through a Sichtbarkeiten row and searches for it by text. The third stores raw employee
        ''' rows and reads one member's names.
        ''' </summary>
        Private Shared Function NewEvent(businessId As Guid, name As String) As [Event]
            ' The dates put 9 March inside the preparation span but before EventStart, and make 12
            ' March the last event day; the assertions below depend on exactly these values.
            Return New [Event] With {.EventUID = Guid.NewGuid(), .BusinessId = businessId, .Name = name, .Shortname = "SF",
                .EventStart = #2031-03-10#, .EventEnd = #2031-03-12#, .EventStartTime = New TimeSpan(18, 0, 0),
                .PreparationStart = #2031-03-08#, .Visibility = HumanResourcesEnums.Events.EventVisibilities.Company}
        End Function

        <Fact>
        Public Sub EventIsFoundInItsDaysAndPreparationAndCancelledOnDelete()
            Dim summerParty = NewEvent(Guid.NewGuid(), "Sommerfest")
            Dim events As New EventsRepository(Contexts.ContextFactory)
            events.Add(summerParty)
            Save(AddressOf events.SaveChanges)

            Dim again As New EventsRepository(Contexts.ContextFactory)
            ' 9 March is a preparation day only, so finding the event here with the default
            ' arguments shows that preparation days match; Single also fails if the event comes
            ' back twice.
            Dim loaded = again.GetEvents(#2031-03-09#, #2031-03-09#).Single(Function(ev) ev.EventUID = summerParty.EventUID)
            Assert.Equal(New TimeSpan(18, 0, 0), loaded.EventStartTime)
            ' Same one-day window with the third argument False: here the preparation day is
            ' expected no longer to match.
            Assert.DoesNotContain(again.GetEvents(#2031-03-09#, #2031-03-09#, False), Function(ev) ev.EventUID = summerParty.EventUID)
            ' A window starting on the last event day, 12 March, still finds the event with the
            ' fifth argument False; the next assertion expects True to leave it out for the same
            ' window.
            Assert.Contains(again.GetEvents(#2031-03-12#, #2031-03-20#, Nothing, Nothing, False), Function(ev) ev.EventUID = summerParty.EventUID)
            Assert.DoesNotContain(again.GetEvents(#2031-03-12#, #2031-03-20#, Nothing, Nothing, True), Function(ev) ev.EventUID = summerParty.EventUID)

            ' The instance this repository loaded is the one handed back to its own Delete before
            ' its SaveChanges runs through Save.
            again.Delete(loaded)
            Save(AddressOf again.SaveChanges)
            ' A fresh repository searching all the event's days, 9 to 12 March, must no longer
            ' return it.
            Assert.DoesNotContain(New EventsRepository(Contexts.ContextFactory).GetEvents(#2031-03-09#, #2031-03-12#), Function(ev) ev.EventUID = summerParty.EventUID)
        End Sub

        <Fact>
        Public Sub SearchFindsCompanyEventsOnlyInTheirBusiness()
            Dim businessId = Guid.NewGuid()
            ' The business id in N format (32 hex digits, no dashes) goes into the name, so the
            ' search text below matches this event alone.
            Dim fair = NewEvent(businessId, "Messe " & businessId.ToString("N"))
            Dim events As New EventsRepository(Contexts.ContextFactory)
            events.Add(fair)
            Save(AddressOf events.SaveChanges)
            ' The visibility row ties the event (LinkUID) to the business (BetriebUID) with the
            ' events link type; the search is expected to reach the event only through this row.
            Store(New Sichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .BetriebUID = businessId, .LinkUID = fair.EventUID, .LinkTyp = HumanResourcesEnums.SichtbarkeitLinkTypen.Events})

            ' 11 March is a middle event day, and UserEmploymentId is a fresh id with no editor
            ' rows, so the expected Source of Employment means the match came through the
            ' business.
            Dim search As New EventSearchParameters With {.Day = #2031-03-11#, .SearchText = businessId.ToString("N"), .UserEmploymentId = Guid.NewGuid(), .BusinessIds = {businessId}}
            Dim found = New EventsRepository(Contexts.ContextFactory).SearchEvents(search).Single()
            Assert.Equal(fair.EventUID, found.EventUID)
            Assert.Equal(UserEmploymentEventSource.Employment, found.Source)
            ' The same text and day with an unrelated business id must find nothing.
            search.BusinessIds = {Guid.NewGuid()}
            Assert.Empty(New EventsRepository(Contexts.ContextFactory).SearchEvents(search))
        End Sub

        <Fact>
        Public Sub EmployedMemberCarriesTheNamesOfItsEmployment()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), eventId = Guid.NewGuid()
            ' Geschlecht True is the stored flag the member's Gender is expected to map to
            ' Weiblich.
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Lena", .Name = "Berg", .Rufname = "Lena", .Kürzel = "LB", .Geschlecht = True}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId, .Von = #2030-01-01#}
            ' The participant row points at the employment, not the employee, with TeilnehmerTyp
            ' Mitarbeiter, and only the event's id is used, never an event row; the repository is
            ' expected to join through the employment's home business and department to the names
            ' asserted below.
            Store(employee, employment,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Festhalle", .Kürzel = "FH"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Service", .Kürzel = "SV"},
                  New EventTeilnehmer With {.EventTeilnehmerUID = Guid.NewGuid(), .EventUID = eventId, .TeilnehmerUID = employment.BeschäftigungUID, .TeilnehmerTyp = HumanResourcesEnums.EventTeilnehmerTyp.Mitarbeiter, .ErstelltAm = #2031-01-01#, .ErstellerUID = employment.BeschäftigungUID})

            Dim member = New MembersRepository(Contexts.ContextFactory).GetEventMembers(eventId).Single()
            ' Comparing two arrays checks all four names, in order, in one assertion.
            Assert.Equal({"Lena", "Berg", "Festhalle", "Service"}, {member.FirstName, member.LastName, member.BusinessName, member.DepartmentName})
            Assert.Equal(HumanResourcesEnums.Geschlecht.Weiblich, member.Gender)
            Assert.Equal(employment.BeschäftigungUID, member.CreatorUID)
        End Sub
    End Class
End Namespace
