Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>
    ''' 012's repositories on the suite's MariaDB (services/10-mariadb.sh, 20-schema.sh), each
    ''' handed the Func(Of Entities) that the Kernel hands it.
    ''' </summary>
    Public Class RepositoriesOnMariaDbTests
        ''' <summary>
        ''' Each call opens a new Entities on the suite's connection string; repositories, Store and
        ''' Write each get their own context, so a row shows in a new repository only after it has
        ''' been saved.
        ''' </summary>
        Private Shared ReadOnly ContextFactory As Func(Of Entities) = Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString())

        ''' <summary>Writes rows straight through Entities, for what the repository under test only reads.</summary>
        Private Shared Sub Store(ParamArray rows As Object())
            Write(Data.Entity.EntityState.Added, rows)
        End Sub

        ''' <summary>Adds or removes rows straight through Entities.</summary>
        Private Shared Sub Write(state As Data.Entity.EntityState, rows As Object())
            ' One context per call, disposed after its single SaveChanges, so no tracked entity
            ' carries over between calls.
            Using context = ContextFactory()
                For Each row In rows
                    ' Setting the state attaches the object, so Deleted needs only the key, as the
                    ' cleanup of contract articles shows; all rows go out in the one SaveChanges
                    ' below.
                    context.Entry(row).State = state
                Next
                context.SaveChanges()
            End Using
        End Sub

        <Fact>
        Public Sub StatesAreSavedLoadedAndCancelled()
            Dim states As New Common.StatesRepository(ContextFactory)
            Dim state As New Models.Common.State With {.StateUID = Guid.NewGuid(), .Name = "Offen", .ShortName = "OF", .Type = StatuswerteTypen.Task, .HotkeyModifiers = 5}
            states.Add(state)
            ' The state is written only by SaveChanges; a second repository then reads it from the
            ' database.
            states.SaveChanges()

            Dim again As New Common.StatesRepository(ContextFactory)
            Dim loaded = again.GetState(state.StateUID)
            Assert.Equal("Offen", loaded.Name)
            ' HotkeyModifiers comes back as 5, the value set on the model.
            Assert.Equal(5, CInt(loaded.HotkeyModifiers))

            again.Delete(loaded)
            again.SaveChanges()
            Dim afterwards As New Common.StatesRepository(ContextFactory)
            Assert.DoesNotContain(afterwards.GetStates(StatuswerteTypen.Task, False), Function(s) s.StateUID = state.StateUID)
            ' A saved deletion keeps the row: GetStates leaves it out with False and lists it
            ' again with True, so the state is cancelled, not removed.
            Assert.Contains(afterwards.GetStates(StatuswerteTypen.Task, True), Function(s) s.StateUID = state.StateUID)
        End Sub

        <Fact>
        Public Sub AStatesPendingEditOrDeletionTakesThePlaceOfItsStoredRow()
            Dim states As New Common.StatesRepository(ContextFactory)
            Dim state As New Models.Common.State With {.StateUID = Guid.NewGuid(), .Name = "Offen", .ShortName = "OF", .Type = StatuswerteTypen.Task}
            states.Add(state)
            states.SaveChanges()

            Dim again As New Common.StatesRepository(ContextFactory)
            Dim loaded = again.GetState(state.StateUID)
            loaded.Name = "In Arbeit"
            again.MarkAsChanged(loaded)
            ' Before any save, the edited name already replaces the stored one in GetStates, and
            ' the state appears once, not twice.
            Assert.Equal({"In Arbeit"}, again.GetStates(StatuswerteTypen.Task, False).Where(Function(s) s.StateUID = state.StateUID).Select(Function(s) s.Name))
            again.Delete(loaded)
            ' A pending deletion hides the stored row from GetStates before it is saved.
            Assert.DoesNotContain(again.GetStates(StatuswerteTypen.Task, False), Function(s) s.StateUID = state.StateUID)
            again.SaveChanges()
        End Sub

        <Fact>
        Public Sub CustomerAddressesAreSavedAndFoundByCustomer()
            Dim customerId = Guid.NewGuid()
            Dim addresses As New CustomerManagement.CustomerAddressesRepository(ContextFactory)
            addresses.Add(New Models.CustomerManagement.CustomerAddress With {.CustomerAddressUID = Guid.NewGuid(), .CustomerUID = customerId, .Name = "Filiale Nord", .City = "Kiel", .PostCode = "24103"})
            addresses.SaveChanges()

            ' GetCustomerAddresses takes a list of customer ids; the one address stored for this
            ' customer comes back with its name and city.
            Dim found = New CustomerManagement.CustomerAddressesRepository(ContextFactory).GetCustomerAddresses({customerId}).Single()
            Assert.Equal("Filiale Nord", found.Name)
            Assert.Equal("Kiel", found.City)
        End Sub

        <Fact>
        Public Sub BusinessesLeaveCancelledOnesOutUnlessAsked()
            Dim open As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Werk Ost", .Kürzel = "WO", .TageswechselTyp = 1}
            Dim cancelled As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Werk Alt", .Kürzel = "WA", .Storno = True}
            ' Both businesses are written straight through Entities; only the second has Storno
            ' set.
            Store(open, cancelled)

            Dim businesses As New Assignments.BusinessesRepository(ContextFactory)
            Dim ids = {open.BetriebUID, cancelled.BetriebUID}
            ' By default the cancelled business is left out; Bezeichnung comes back as Name.
            Assert.Equal({"Werk Ost"}, businesses.GetBusinesses(ids).Select(Function(b) b.Name).ToArray())
            ' deleted:=True includes the cancelled business, giving both.
            Assert.Equal(2, businesses.GetBusinesses(ids, deleted:=True).Count())
            ' With IfContainsAllItemLoadAll, a list holding Guid.Empty loads all businesses, among
            ' them the open one stored above.
            Assert.Contains(businesses.GetBusinesses({Guid.Empty}, IfContainsAllItemLoadAll:=True), Function(b) b.BusinessUID = open.BetriebUID)
        End Sub

        <Fact>
        Public Sub RoomsAndTheirReservationsWithinAPeriod()
            Dim businessId = Guid.NewGuid()
            Store(New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Tagungshaus", .Kürzel = "TH"})
            Dim rooms As New Rooms.RoomsRepository(ContextFactory)
            Dim room As New Models.Rooms.Room With {.Id = Guid.NewGuid(), .BusinessId = businessId, .Name = "Saal 1", .Shortname = "S1", .Color = 7}
            rooms.Add(room)
            ' Rooms are a data component: they are saved into the shared context, as the data
            ' component system's proxy does.
            Using context = New DataComponentContextFactory(ContextFactory, Nothing).CreateContext()
                ' The repository hands its changes to the shared context, and
                ' EntitiesContext.SaveChanges then writes them; the Using disposes the context
                ' afterwards.
                rooms.SaveChanges(context)
                context.EntitiesContext.SaveChanges()
            End Using
            ' GetBusinessRooms finds the saved room by its business id.
            Assert.Equal({"Saal 1"}, New Rooms.RoomsRepository(ContextFactory).GetBusinessRooms(businessId).Select(Function(r) r.Name).ToArray())

            Dim inside As New Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.Id, .Titel = "Schulung", .Beginn = #2031-03-02 09:00:00#, .Ende = #2031-03-02 12:00:00#, .AnzahlPersonen = 12}
            ' The first reservation lies within March, the second starts on the last days of March
            ' and ends in April.
            Dim across As New Raumreservierungen With {.ReservierungUID = Guid.NewGuid(), .RaumUID = room.Id, .Titel = "Messe", .Beginn = #2031-03-30 09:00:00#, .Ende = #2031-04-02 12:00:00#}
            Store(inside, across)

            Dim book As New ReservationBook.ReservationBookRepository(ContextFactory)
            Dim found = book.GetReservations(#2031-03-01#, #2031-03-31#).Where(Function(r) r.RoomId = room.Id).ToList()
            ' Only the reservation wholly inside the period comes back; the one crossing its end
            ' is left out.
            Assert.Equal({"Schulung"}, found.Select(Function(r) r.Titel).ToArray())
            ' The reservation has no color of its own: the 7 is the room's color.
            Assert.Equal(7, found(0).Color)
            Assert.Equal(Models.ReservationBook.ReservationTyp.RoomReservation, found(0).Typ)

            book.Delete(found(0))
            book.SaveChanges()
            ' Deleting through the reservation book and saving removes the reservation, so a new
            ' repository finds none for the room.
            Assert.Empty(New ReservationBook.ReservationBookRepository(ContextFactory).GetReservations(#2031-03-01#, #2031-03-31#).Where(Function(r) r.RoomId = room.Id))
        End Sub

        <Fact>
        Public Sub EmploymentsOfABusinessOnADayWithTheirEmployee()
            Dim businessId = Guid.NewGuid()
            Dim departmentId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Jana", .Name = "Ost", .Rufname = "Jana", .Kürzel = "JO"}
            Dim active As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId, .Status = 2, .Von = #2030-01-01#, .Farbe = 5}
            ' The second employment began two years ago and ended yesterday, so it covers neither
            ' the day asked below nor today.
            Dim ended As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = businessId, .StammabteilungUID = departmentId, .Status = 2, .Von = Date.Today.AddYears(-2), .Bis = Date.Today.AddDays(-1)}
            Store(New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Werk Süd", .Kürzel = "WS"}, employee, active, ended)

            Dim employments As New Employees.EmploymentsRepository(ContextFactory)
            Dim onDay = employments.GetEmployments({businessId}, {departmentId}, #2030-06-01#, Nothing)
            ' Only the employment running on the asked day comes back for that business and
            ' department.
            Assert.Equal({active.BeschäftigungUID}, onDay.Select(Function(e) e.EmploymentUID).ToArray())
            Assert.Equal("Ost", onDay(0).EmployeeLastName)
            ' The employee's last name and the business name are joined in from the stored ADR and
            ' FST_Betriebe rows.
            Assert.Equal("Werk Süd", onDay(0).BusinessName)

            Dim current = New Feeds.EmploymentsRepository(ContextFactory).GetCurrentEmployments().Select(Function(e) e.EmploymentUID).ToList()
            Assert.Contains(active.BeschäftigungUID, current)
            ' GetCurrentEmployments keeps the employment without an end and drops the one that
            ' ended yesterday.
            Assert.DoesNotContain(ended.BeschäftigungUID, current)
        End Sub

        <Fact>
        Public Sub TaskFoldersAreSavedAsADataComponentAndLoadedWithTheirParent()
            Dim businessId = Guid.NewGuid()
            Store(New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Zentrale", .Kürzel = "ZE"})
            Dim parent As New Models.TaskManagement.TaskFolder With {.ProjectUID = Guid.NewGuid(), .Groupable_Name = "Entwicklung", .Shortname = "EN", .FactoryUID = businessId}
            ' The child points to the parent through ParentUID; both belong to the business stored
            ' above.
            Dim child As New Models.TaskManagement.TaskFolder With {.ProjectUID = Guid.NewGuid(), .ParentUID = parent.ProjectUID, .Groupable_Name = "Oberfläche", .Shortname = "OF", .FactoryUID = businessId, .Groupable_Color = 3}
            Dim folders As New TaskManagement.FoldersRepository(ContextFactory)
            folders.Add(parent)
            folders.Add(child)
            Using context = New DataComponentContextFactory(ContextFactory, Nothing).CreateContext()
                ' Folders are written through the shared context like the rooms above: the
                ' repository's changes first, then the context's SaveChanges.
                folders.SaveChanges(context)
                context.EntitiesContext.SaveChanges()
            End Using

            Dim loaded = New TaskManagement.FoldersRepository(ContextFactory).GetItem(child.ProjectUID)
            Assert.Equal("Oberfläche", loaded.Groupable_Name)
            Assert.Equal(3, loaded.Groupable_Color)
            ' ParentFolderName is the parent folder's Groupable_Name, read with the child.
            Assert.Equal("Entwicklung", loaded.ParentFolderName)
        End Sub

        <Fact>
        Public Sub ARestrictedTaskFolderShowsToAnEmploymentByItsCurrentTeamOrMembership()
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .StammbetriebUID = Guid.NewGuid(), .StammabteilungUID = Guid.NewGuid()}
            Dim byTeam As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Kasse"}
            Dim byMembership As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Lager"}
            Dim team = Guid.NewGuid(), other = Guid.NewGuid(), since = Date.Today.AddMonths(-1), until = Date.Today.AddMonths(1)
            ' Both folders' visibility rows name a business and department other than the
            ' employment's, so neither can show by business or department alone.
            Store(employment, byTeam, byMembership, New ADR_TeamZuordnungen With {.BeschäftigungUID = employment.BeschäftigungUID, .TeamUID = team},
                  New ProjektTeams With {.ProjektTeamUID = Guid.NewGuid(), .ProjektUID = byTeam.ProjektUID, .TeamUID = team, .Start = since, .Ende = until},
                  New ProjektMitglieder With {.ProjektMitgliedUID = Guid.NewGuid(), .ProjektUID = byTeam.ProjektUID, .BeschäftigungUID = other},
                  New ProjektTeams With {.ProjektTeamUID = Guid.NewGuid(), .ProjektUID = byMembership.ProjektUID, .TeamUID = other},
                  New ProjektMitglieder With {.ProjektMitgliedUID = Guid.NewGuid(), .ProjektUID = byMembership.ProjektUID, .BeschäftigungUID = employment.BeschäftigungUID, .Start = since, .Ende = until},
                  New Sichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .LinkTyp = SichtbarkeitLinkTypen.AufgabenOrdner, .LinkUID = byTeam.ProjektUID, .BetriebUID = other, .AbteilungUID = other},
                  New Sichtbarkeiten With {.SichtbarkeitUID = Guid.NewGuid(), .LinkTyp = SichtbarkeitLinkTypen.AufgabenOrdner, .LinkUID = byMembership.ProjektUID, .BetriebUID = other, .AbteilungUID = other})

            Dim visible = New TaskManagement.FoldersRepository(ContextFactory).GetEmploymentFolders(employment.BeschäftigungUID).Select(Function(f) f.ProjectUID).ToList()
            ' byTeam shows through the employment's team, which is linked to that folder for a
            ' period around today; its member row belongs to another employment.
            Assert.Contains(byTeam.ProjektUID, visible)
            ' byMembership shows through the employment's own member row, running from a month ago
            ' to a month ahead; its team link is for another team.
            Assert.Contains(byMembership.ProjektUID, visible)
        End Sub

        <Fact>
        Public Sub AnAbsenceRequestedForAWeekGivesItsWorkingDaysWithTheReason()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Tim", .Name = "Nord", .Rufname = "Tim"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid(), .Status = 2}
            Dim reason As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid(), .Bezeichnung = "Urlaub", .Kürzel = "U", .Farbe = 9, .Fehltag = 1}
            Store(employee, employment, reason)

            Dim absences As New Employees.AbsencesRepository(ContextFactory)
            ' The request runs from a Monday to the following Sunday, with the note and a time
            ' account factor of 0.5.
            absences.Request(New Models.Employees.AbsenceRequest With {.EmploymentId = employment.BeschäftigungUID, .AbsenceReasonId = reason.FehlgrundUID, .From = #2031-03-03#, .Until = #2031-03-09#, .Note = "Sommer", .AbsenceReasonTimeAccountFactor = 0.5})

            Dim days = absences.GetAbsences({employment.BeschäftigungUID}, #2031-03-01#, #2031-03-31#).OrderBy(Function(a) a.Day).ToList()
            ' Only the five weekdays, Monday to Friday, are stored as absence days.
            Assert.Equal({3, 4, 5, 6, 7}, days.Select(Function(a) a.Day.Day).ToArray())
            ' Each day carries the reason's name from FST_Fehlgründe and the factor given in the
            ' request.
            Assert.All(days, Sub(a) Assert.Equal(("Urlaub", 0.5), (a.ReasonName, a.ReasonTimeAccountsFactor)))
            Assert.Equal("Tim", days(0).EmploymentName)
            ' All days of the one request share a single GroupUID.
            Assert.Single(days.Select(Function(a) a.GroupUID).Distinct())
        End Sub

        <Fact>
        Public Sub NationwideHolidaysCountForEveryBusinessAndEmployment()
            Dim holiday As New FST_Feiertage With {.FeiertagUID = Guid.NewGuid(), .Datum = #2032-10-26#, .Bezeichnung = "Nationalfeiertag"}
            ' The assignment's BetriebUID is Guid.Empty, and the holiday is still found for the
            ' employment's own business below.
            Dim nationwide As New FST_FeiertageZuordnungen With {.FeiertagUID = holiday.FeiertagUID, .BetriebUID = Guid.Empty, .Aktiv = True}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .StammbetriebUID = Guid.NewGuid()}
            Store(holiday, nationwide, employment)
            Try
                Dim holidays As New Common.HolidaysRepository(ContextFactory)
                ' Holidays1 is keyed by business id and holds the holiday's dates within the asked
                ' period.
                Assert.Equal({#2032-10-26#}, holidays.GetHolidaysByBusiness({employment.StammbetriebUID}, #2032-10-01#, #2032-10-31#).Holidays1(employment.StammbetriebUID))
                ' The same holiday reaches the employment through its home business.
                Assert.Equal({"Nationalfeiertag"}, holidays.GetEmploymentHolidays(employment.BeschäftigungUID, #2032-10-01#, #2032-10-31#).Select(Function(h) h.Name))
            Finally
                ' The Finally block removes the three rows written above, even when an assertion
                ' fails.
                Write(Data.Entity.EntityState.Deleted, {holiday, nationwide, employment})
            End Try
        End Sub

        <Fact>
        Public Sub AnAttachmentIsSavedFoundByItsLinkAndDeleted()
            Dim linkId = Guid.NewGuid()
            Dim attachments As New Documents.AttachmentsRepository(ContextFactory)
            Dim document As New Models.Documents.Document With {.Id = Guid.NewGuid(), .LinkType = AnhangLinkTypen.KundeProjekt, .LinkUID = linkId, .Name = "Angebot", .Filename = "angebot.pdf", .CreatedAt = #2031-03-03#}
            attachments.Add(document)
            attachments.SaveChanges()

            Dim again As New Documents.AttachmentsRepository(ContextFactory)
            ' The document is found by link type and link id at visibility Jeder; Name maps to the
            ' stored title.
            Dim found = again.GetAttachments(AnhangLinkTypen.KundeProjekt, linkId, Sichtbarkeitslevel.Jeder).Single()
            Assert.Equal("Angebot", found.Name)
            Assert.Equal("angebot.pdf", again.GetAttachment(document.Id).Filename)
            ' The same link id under another link type gives nothing.
            Assert.Empty(again.GetAttachments(AnhangLinkTypen.Beschäftigungen, linkId, Sichtbarkeitslevel.Jeder))

            again.Delete(found)
            ' A pending deletion already hides the stored row before it is saved.
            Assert.Empty(again.GetAttachments({document.Id}))
            again.SaveChanges()
            ' After the save a new repository finds nothing for the id either.
            Assert.Empty(New Documents.AttachmentsRepository(ContextFactory).GetAttachments({document.Id}))
        End Sub

        <Fact>
        Public Sub AMeetingListsTheResourcesOfItsReservationsButNotOfCancelledOnes()
            Dim meetingId = Guid.NewGuid()
            Dim beamer As New Ressourcen With {.RessourceUID = Guid.NewGuid(), .Bezeichnung = "Beamer", .TypUID = Guid.NewGuid(), .BetriebUID = Guid.NewGuid()}
            Dim kept As New Reservierungen With {.ReservierungUID = Guid.NewGuid(), .TerminUID = meetingId, .Bezeichnung = "Runde", .Start = #2031-03-03 9:00#, .Ende = #2031-03-03 10:00#}
            Dim cancelled As New Reservierungen With {.ReservierungUID = Guid.NewGuid(), .TerminUID = meetingId, .Bezeichnung = "Alt", .Start = #2031-03-03 9:00#, .Ende = #2031-03-03 10:00#, .Storniert = True}
            ' The kept reservation holds 2 beamers, the cancelled one 5, both for the same
            ' meeting.
            Dim rows As Object() = {beamer, kept, cancelled,
                New ReservierteRessourcen With {.EntleihungsUID = Guid.NewGuid(), .ReservierungUID = kept.ReservierungUID, .RessourceUID = beamer.RessourceUID, .Anzahl = 2},
                New ReservierteRessourcen With {.EntleihungsUID = Guid.NewGuid(), .ReservierungUID = cancelled.ReservierungUID, .RessourceUID = beamer.RessourceUID, .Anzahl = 5}}
            Store(rows)
            Try
                Dim reserved = New MeetingManagement.MeetingReservationsRepository(ContextFactory).GetReservations(meetingId).Single()
                Assert.Equal("Beamer", reserved.Name)
                ' 2, not 7: the cancelled reservation's resources are not counted.
                Assert.Equal(2, reserved.ReservedObjects)
                Assert.Equal(beamer.RessourceUID, reserved.ResourceUID)
            Finally
                Write(Data.Entity.EntityState.Deleted, rows)
            End Try
        End Sub

        <Fact>
        Public Sub ATreeListIsSavedWithItsItemsFoundByItsEditorAndDeletedWithThem()
            Dim editorId = Guid.NewGuid()
            ' The unit of work holds a list repository and an item repository; one SaveChanges
            ' writes both.
            Dim unit As New TreeLists.TreeListUnitOfWork(ContextFactory)
            Dim list As New Models.TreeLists.TreeList With {.TreeListUID = Guid.NewGuid(), .Titel = "Einkauf", .ShortName = "EK", .EditorUID = editorId}
            unit.Lists.Add(list)
            unit.Items.Add(New Models.TreeLists.TreeListItem With {.ItemUID = Guid.NewGuid(), .TreeListUID = list.TreeListUID, .Titel = "Papier", .CountPlan = 3, .IsFavorite = True})
            unit.SaveChanges()

            Dim again As New TreeLists.TreeListUnitOfWork(ContextFactory)
            ' GetEmploymentLists finds the list by its EditorUID.
            Dim found = again.Lists.GetEmploymentLists(editorId).Single()
            Assert.Equal("Einkauf", found.Titel)
            Dim item = again.Items.GetListItems(list.TreeListUID).Single()
            Assert.Equal("Papier", item.Titel)
            Assert.Equal(3, item.CountPlan)
            Assert.True(item.IsFavorite)
            ' No template was set on the item, so it reads back as keineVorlage.
            Assert.Equal(HumanResourcesEnums.TreeListVorlage.keineVorlage, item.Template)

            again.Lists.Delete(found)
            again.SaveChanges()
            Dim afterwards As New TreeLists.TreeListUnitOfWork(ContextFactory)
            Assert.Empty(afterwards.Lists.GetEmploymentLists(editorId))
            ' Deleting the list and saving also removed its items.
            Assert.Empty(afterwards.Items.GetListItems(list.TreeListUID))
        End Sub

        <Fact>
        Public Sub AServiceTripIsSavedFoundByItsLinkAndDeleted()
            Dim meetingId = Guid.NewGuid()
            Dim trips As New ServiceTrips.ServiceTripsRepository(ContextFactory)
            Dim trip As New Models.ServiceTrips.ServiceTrip With {.TripUID = Guid.NewGuid(), .Name = "Kunde Kiel", .LinkTyp = DienstfahrtLinkTypen.Meeting, .LinkUID = meetingId, .StartPlace = "Hamburg", .DestinationPlace = "Kiel", .PlannedDistance = 98}
            trips.Add(trip)
            trips.SaveChanges()

            Dim again As New ServiceTrips.ServiceTripsRepository(ContextFactory)
            ' GetServiceTrips finds the trip by its link type and meeting id.
            Dim found = again.GetServiceTrips(DienstfahrtLinkTypen.Meeting, meetingId).Single()
            Assert.Equal("Kiel", found.DestinationPlace)
            ' PlannedDistance reads back as 98.
            Assert.Equal(98, CInt(found.PlannedDistance))

            again.Delete(found)
            again.SaveChanges()
            Assert.Empty(New ServiceTrips.ServiceTripsRepository(ContextFactory).GetServiceTrips(DienstfahrtLinkTypen.Meeting, meetingId))
        End Sub

        <Fact>
        Public Sub BucketsAreAssignedToSetsFoundBySetAndUnassigned()
            Dim setId = Guid.NewGuid()
            Dim otherSetId = Guid.NewGuid()
            Dim assignments As New ScrumBuckets.BucketSetBucketRepository(ContextFactory)
            Dim first As New Models.ScrumBuckets.BucketSetBucket With {.BucketSetBucketUID = Guid.NewGuid(), .BucketSetUID = setId, .BucketUID = Guid.NewGuid()}
            Dim other As New Models.ScrumBuckets.BucketSetBucket With {.BucketSetBucketUID = Guid.NewGuid(), .BucketSetUID = otherSetId, .BucketUID = Guid.NewGuid()}
            assignments.Add(first)
            assignments.Add(other)
            assignments.SaveChanges()

            Dim again As New ScrumBuckets.BucketSetBucketRepository(ContextFactory)
            ' The single-id overload returns only the assignment of that set; the list overload
            ' below returns those of both sets.
            Assert.Equal({first.BucketUID}, again.GetBucketSetBuckets(setId).Select(Function(b) b.BucketUID).ToArray())
            Assert.Equal(2, again.GetBucketSetBuckets({setId, otherSetId}).Count())

            again.Delete(first)
            again.Delete(other)
            again.SaveChanges()
            ' Both deletions went out in one SaveChanges, so neither set has an assignment left.
            Assert.Empty(New ScrumBuckets.BucketSetBucketRepository(ContextFactory).GetBucketSetBuckets({setId, otherSetId}))
        End Sub

        <Fact>
        Public Sub ACustomersDeliveryIsSavedFoundByQueryAndDeleted()
            Dim customerId = Guid.NewGuid()
            Dim deliveries As New CustomerManagement.DeliveriesRepository(ContextFactory)
            deliveries.Add(New Models.CustomerManagement.DeliveryInfo With {.DeliveryUID = Guid.NewGuid(), .CustomerUID = customerId, .Title = "Ersatzteile", .City = "Kiel", .PriceNetto = 40})
            deliveries.SaveChanges()

            Dim again As New CustomerManagement.DeliveriesRepository(ContextFactory)
            ' GetItems filters with the predicate inside a Query object; here it finds the one
            ' delivery of this customer.
            Dim found = again.GetItems(New Models.Repositories.Query(Of Models.CustomerManagement.DeliveryInfo)(Function(d) d.CustomerUID = customerId)).Single()
            Assert.Equal("Ersatzteile", found.Title)
            Assert.Equal(40D, found.PriceNetto)

            again.Delete(found)
            again.SaveChanges()
            ' After the deletion is saved, GetItem returns Nothing for the id.
            Assert.Null(New CustomerManagement.DeliveriesRepository(ContextFactory).GetItem(found.DeliveryUID))
        End Sub

        <Fact>
        Public Sub ACustomersSystemIsSavedRenamedAndDeleted()
            Dim customerId = Guid.NewGuid()
            Dim systems As New CustomerManagement.SystemsRepository(ContextFactory)
            systems.Add(New Models.CustomerManagement.CustomerSystem With {.SystemUID = Guid.NewGuid(), .CustomerUID = customerId, .Name = "Kasse 1", .SortId = 1})
            systems.SaveChanges()

            Dim again As New CustomerManagement.SystemsRepository(ContextFactory)
            Dim found = again.GetCustomerSystems({customerId}).Single()
            found.Name = "Kasse Nord"
            ' MarkAsChanged makes SaveChanges write the new name, which a new repository reads
            ' back.
            again.MarkAsChanged(found)
            again.SaveChanges()
            Assert.Equal("Kasse Nord", New CustomerManagement.SystemsRepository(ContextFactory).GetSystem(found.SystemUID).Name)

            ' The same repository can delete the system after it has already saved the rename.
            again.Delete(found)
            again.SaveChanges()
            Assert.Empty(New CustomerManagement.SystemsRepository(ContextFactory).GetCustomerSystems({customerId}))
        End Sub

        <Fact>
        Public Sub ContractArticlesOfADayLeaveExpiredAndCancelledOnesOutUnlessAsked()
            ' The current article is valid from a start without an end, the expired one ended the
            ' year before the asked day.
            Dim current As New Models.CustomerManagement.ContractArticle With {.ArticleUID = Guid.NewGuid(), .Name = "Wartung", .ValidFrom = #2031-01-01#}
            Dim expired As New Models.CustomerManagement.ContractArticle With {.ArticleUID = Guid.NewGuid(), .Name = "Altvertrag", .ValidFrom = #2030-01-01#, .ValidTo = #2030-12-31#}
            Dim articles As New CustomerManagement.ContractArticlesRepository(ContextFactory)
            articles.Add(current)
            articles.Add(expired)
            articles.SaveChanges()
            Dim ids = {current.ArticleUID, expired.ArticleUID}
            Try
                Dim again As New CustomerManagement.ContractArticlesRepository(ContextFactory)
                Dim ofDay = Function(filter As Models.CustomerManagement.ContractArticlesFilter) again.GetArticles(filter).Where(Function(a) ids.Contains(a.ArticleUID)).Select(Function(a) a.Name).OrderBy(Function(n) n).ToArray()
                ' For the asked day the expired article is left out by default.
                Assert.Equal({"Wartung"}, ofDay(New Models.CustomerManagement.ContractArticlesFilter With {.ForDay = #2031-06-01#}))
                ' GetOld includes the expired article; the names are sorted, so Altvertrag comes
                ' first.
                Assert.Equal({"Altvertrag", "Wartung"}, ofDay(New Models.CustomerManagement.ContractArticlesFilter With {.ForDay = #2031-06-01#, .GetOld = True}))

                ' An article added and deleted before a save is forgotten.
                Dim draft As New Models.CustomerManagement.ContractArticle With {.ArticleUID = Guid.NewGuid(), .Name = "Entwurf", .ValidFrom = #2031-01-01#}
                again.Add(draft)
                again.Delete(draft)
                ' Added and then deleted before a save, the draft is neither found by id nor
                ' listed.
                Assert.Null(again.GetArticle(draft.ArticleUID))
                Assert.DoesNotContain(again.GetArticles(New Models.CustomerManagement.ContractArticlesFilter With {.ForDay = #2031-06-01#}), Function(a) a.ArticleUID = draft.ArticleUID)

                ' A stored article is cancelled, not removed.
                again.Delete(again.GetArticles(New Models.CustomerManagement.ContractArticlesFilter With {.ForDay = #2031-06-01#}).Single(Function(a) a.ArticleUID = current.ArticleUID))
                again.SaveChanges()
                ' After the saved deletion the current article no longer shows for the day, and
                ' the expired one still needs GetOld, so the query gives neither.
                Assert.Empty(New CustomerManagement.ContractArticlesRepository(ContextFactory).GetArticles(New Models.CustomerManagement.ContractArticlesFilter With {.ForDay = #2031-06-01#}).Where(Function(a) ids.Contains(a.ArticleUID)))
            Finally
                ' The cleanup builds new FST_Vertragsartikel objects holding only the ids; Write
                ' marks them Deleted, which removes both rows by key.
                Write(Data.Entity.EntityState.Deleted, ids.Select(Function(id) New FST_Vertragsartikel With {.ArtikelUID = id}).ToArray())
            End Try
        End Sub

        <Fact>
        Public Sub TeamMembersAreSavedWithTheirNameAndRemoved()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Ida", .Name = "Berg", .Rufname = "Ida"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid()}
            Store(employee, employment)
            Dim teamId = Guid.NewGuid()
            Try
                Dim members As New Organization.TeamMemberRepository(ContextFactory)
                members.Add(New Models.Organization.TeamMember With {.TeamId = teamId, .EmploymentId = employment.BeschäftigungUID, .Function = "Leitung", .SortId = 1})
                members.SaveChanges()

                Dim again As New Organization.TeamMemberRepository(ContextFactory)
                Dim member = again.GetTeamMembers(teamId).Single()
                ' The member's EmploymentName is joined in from the stored ADR row.
                Assert.Equal("Ida", member.EmploymentName)
                Assert.Equal("Leitung", member.Function)

                again.Delete(member)
                again.SaveChanges()
                ' After the saved deletion the team has no members.
                Assert.Empty(New Organization.TeamMemberRepository(ContextFactory).GetTeamMembers(teamId))
            Finally
                Write(Data.Entity.EntityState.Deleted, {employee, employment})
            End Try
        End Sub

        <Fact>
        Public Sub AnEmploymentsMeetingsWithinAPeriodAndItsAnswer()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Eva", .Name = "Ost", .Rufname = "Eva"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid()}
            Dim meeting As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Planung", .Von = #2031-03-03 9:00#, .Bis = #2031-03-03 10:00#, .Ort = "Kiel"}
            ' The second meeting is cancelled, and the employment also has a participant row for
            ' it.
            Dim cancelled As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Abgesagt", .Von = #2031-03-04 9:00#, .Bis = #2031-03-04 10:00#, .Storno = True}
            Dim invited As New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = meeting.TerminUID, .BeschäftigungUID = employment.BeschäftigungUID, .TeilnahmeStatus = TerminTeilnahmeStatus.Eingeladen}
            Dim rows As Object() = {employee, employment, meeting, cancelled, invited,
                New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = cancelled.TerminUID, .BeschäftigungUID = employment.BeschäftigungUID}}
            Store(rows)
            Try
                Dim meetings As New EmploymentMeetingsRepository(ContextFactory)
                ' Only the March meeting that is not cancelled comes back for the employment.
                Dim participation = meetings.GetEmploymentMeetingParticipations(employment.BeschäftigungUID, #2031-03-01#, #2031-03-31#).Single()
                Assert.Equal("Planung", participation.MeetingName)
                Assert.Equal("Eva", participation.EmploymentName)
                ' A period without the meeting gives nothing.
                Assert.Empty(meetings.GetEmploymentMeetingParticipations(employment.BeschäftigungUID, #2031-04-01#, #2031-04-30#))

                meetings.SetParticipationState(invited.TerminTeilnehmerUID, TerminTeilnahmeStatus.Zugesagt)
                ' SetParticipationState changes the invited row to Zugesagt, and the next query
                ' reads that state back.
                Assert.Equal(TerminTeilnahmeStatus.Zugesagt, meetings.GetEmploymentMeetingParticipations(employment.BeschäftigungUID, #2031-03-01#, #2031-03-31#).Single().ParticipationState)
            Finally
                Write(Data.Entity.EntityState.Deleted, rows)
            End Try
        End Sub

        <Fact>
        Public Sub TheMeetingListFiltersByEmploymentAndPeriodAndNamesTheCategory()
            Dim employmentId = Guid.NewGuid()
            Dim category As New Kategorien With {.KategorieUID = Guid.NewGuid(), .Bezeichnung = "Jour fixe", .Kürzel = "JF", .Farbe = 4}
            Dim inside As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Planung", .Von = #2031-05-05 9:00#, .Bis = #2031-05-05 10:00#, .KategorieUID = category.KategorieUID}
            Dim archived As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Typ = StatuswerteTypen.Termin, .InternerWert = TerminStatusInternals.Archiv}
            ' The later meeting has a status whose internal value is the archive.
            Dim later As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Später", .Von = #2031-07-05 9:00#, .Bis = #2031-07-05 10:00#, .StatusUID = archived.StatusUID}
            Dim rows As Object() = {category, archived, inside, later,
                New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = inside.TerminUID, .BeschäftigungUID = employmentId},
                New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = later.TerminUID, .BeschäftigungUID = employmentId}}
            Store(rows)
            Try
                Dim list As New MeetingManagement.MeetingListRepository(ContextFactory)
                ' Period and employment together leave only the May meeting.
                Dim found = list.GetMeetings(New Models.MeetingManagement.MeetingListFilter With {.EmploymentID = employmentId, .StartDate = #2031-05-01#, .EndDate = #2031-05-31#}).Single()
                Assert.Equal("Planung", found.Title)
                ' The category name comes from Kategorien through the meeting's KategorieUID.
                Assert.Equal("Jour fixe", found.CategoryName)
                Assert.Equal(1, found.NumberOfParticipants)
                ' Day is the date of the meeting's start, without its time.
                Assert.Equal(#2031-05-05#, found.Day)
                ' With only the employment given, both meetings come back, the archived one
                ' included.
                Assert.Equal(2, list.GetMeetings(New Models.MeetingManagement.MeetingListFilter With {.EmploymentID = employmentId}).Count())
                ' GetArchived False drops the meeting with the archive status.
                Assert.Equal({"Planung"}, list.GetMeetings(New Models.MeetingManagement.MeetingListFilter With {.EmploymentID = employmentId, .GetArchived = False}).Select(Function(m) m.Title))
            Finally
                Write(Data.Entity.EntityState.Deleted, rows)
            End Try
        End Sub

        <Fact>
        Public Sub TheInfoboardFindsReservedResourcesByQuery()
            Dim businessId = Guid.NewGuid()
            Dim boat As New Ressourcen With {.RessourceUID = Guid.NewGuid(), .Bezeichnung = "Boot", .Farbe = 6, .TypUID = Guid.NewGuid(), .BetriebUID = businessId}
            Dim reservation As New Reservierungen With {.ReservierungUID = Guid.NewGuid(), .BetriebUID = businessId, .Bezeichnung = "Ausfahrt", .AnzahlPersonen = 4, .Start = #2031-06-01 10:00#, .Ende = #2031-06-01 12:00#}
            Dim reserved As New ReservierteRessourcen With {.EntleihungsUID = Guid.NewGuid(), .ReservierungUID = reservation.ReservierungUID, .RessourceUID = boat.RessourceUID, .Anzahl = 1}
            Store(boat, reservation, reserved)
            Try
                Dim resources As New Infoboard.ReservedResourcesRepository(ContextFactory)
                ' GetItems filters by business with a Query object; ResourceName comes from the
                ' resource, Title from the reservation.
                Dim found = resources.GetItems(New Models.Repositories.Query(Of Models.Infoboard.ReservedResources)(Function(r) r.BusinessUID = businessId)).Single()
                Assert.Equal("Boot", found.ResourceName)
                Assert.Equal("Ausfahrt", found.Title)
                ' Guests is the reservation's AnzahlPersonen.
                Assert.Equal(4, found.Guests)
                ' GetItem looks the entry up by its EntleihungsUID and gives the reservation it
                ' belongs to.
                Assert.Equal(reservation.ReservierungUID, resources.GetItem(reserved.EntleihungsUID).ReservationUID)
            Finally
                Write(Data.Entity.EntityState.Deleted, {boat, reservation, reserved})
            End Try
        End Sub

        <Fact>
        Public Sub CustomerActionsAreSavedListedWithTheirCategoryAndDeleted()
            Dim category As New Kategorien With {.KategorieUID = Guid.NewGuid(), .Bezeichnung = "Messe", .Kürzel = "ME", .Farbe = 2}
            Store(category)
            Try
                Dim actions As New CustomerManagement.CustomerActionsRepository(ContextFactory)
                Dim action As New Models.CustomerManagement.CustomerAction With {.ActionUID = Guid.NewGuid(), .Name = "Frühjahrsmesse", .Day = #2031-04-01#, .CategoryUID = category.KategorieUID}
                actions.Add(action)
                actions.SaveChanges()

                Dim again As New CustomerManagement.CustomerActionsRepository(ContextFactory)
                Dim found = again.GetActions().Single(Function(a) a.ActionUID = action.ActionUID)
                ' The action's category name is read from the stored Kategorien row.
                Assert.Equal("Messe", found.CategoryName)
                again.Delete(found)
                ' A pending deletion already hides the action from GetActions before it is saved.
                Assert.DoesNotContain(again.GetActions(), Function(a) a.ActionUID = action.ActionUID)
                again.SaveChanges()
                Assert.DoesNotContain(New CustomerManagement.CustomerActionsRepository(ContextFactory).GetActions(), Function(a) a.ActionUID = action.ActionUID)
            Finally
                Write(Data.Entity.EntityState.Deleted, {category})
            End Try
        End Sub

        <Fact>
        Public Sub AGoalIsSavedAndReadWithTheNameOfItsCustomerProject()
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .Bezeichnung = "Umbau", .Farbe = 5}
            Store(project)
            Try
                Dim goals As New Global.Repositories.Roadmaps.Goals.GoalsRepository(ContextFactory)
                Dim goal As New Models.Roadmaps.Goals.Goal With {.Id = Guid.NewGuid(), .Name = "Rohbau fertig", .ProjectId = project.KundenprojektUID}
                goals.Add(goal)
                goals.SaveChanges()

                Dim again As New Global.Repositories.Roadmaps.Goals.GoalsRepository(ContextFactory)
                Dim found = again.GetGoal(goal.Id)
                Assert.Equal("Rohbau fertig", found.Name)
                ' ProjectName and ProjectColor are read from the stored Kundenprojekte row through
                ' ProjectId.
                Assert.Equal("Umbau", found.ProjectName)
                Assert.Equal(5, found.ProjectColor)

                again.Delete(found)
                ' A pending deletion already makes GetGoal give Nothing and GetGoals leave the
                ' goal out.
                Assert.Null(again.GetGoal(goal.Id))
                Assert.DoesNotContain(again.GetGoals(), Function(g) g.Id = goal.Id)
                again.SaveChanges()
                Assert.Null(New Global.Repositories.Roadmaps.Goals.GoalsRepository(ContextFactory).GetGoal(goal.Id))
            Finally
                Write(Data.Entity.EntityState.Deleted, {project})
            End Try
        End Sub

        <Fact>
        Public Sub APropertyIsReadWithTheNamesOfItsCategoryAndGroup()
            Dim category As New FST_PropertyKategorien With {.PropertyKategorieUID = Guid.NewGuid(), .Bezeichnung = "Sprachen"}
            Dim group As New FST_PropertyGruppen With {.PropertyGruppeUID = Guid.NewGuid(), .Bezeichnung = "Fremdsprachen"}
            Dim english As New FST_Properties With {.PropertyUID = Guid.NewGuid(), .Typ = PropertyTyp.Kompetenz, .Bezeichnung = "Englisch", .PropertyKategorieUID = category.PropertyKategorieUID, .PropertyGruppeUID = group.PropertyGruppeUID}
            Store(category, group, english)
            Try
                Dim found = New PropertyRepository(ContextFactory).GetProperty(english.PropertyUID)
                ' The category and group names are joined in from the stored
                ' FST_PropertyKategorien and FST_PropertyGruppen rows.
                Assert.Equal("Sprachen", found.PropertyCategory)
                Assert.Equal("Fremdsprachen", found.PropertyGroup)
            Finally
                Write(Data.Entity.EntityState.Deleted, {english, category, group})
            End Try
        End Sub

        <Fact>
        Public Sub AttachmentsAboveTheRequestedVisibilityAreLeftOut()
            Dim linkId = Guid.NewGuid()
            Dim stored As New Anhänge With {.AnhangUID = Guid.NewGuid(), .LinkTyp = AnhangLinkTypen.KundeProjekt, .LinkUID = linkId, .Titel = "Gehälter", .SichtbarkeitsLevel = Sichtbarkeitslevel.Manager, .ErstelltAm = #2031-03-03#}
            Store(stored)
            Try
                Dim attachments As New Documents.AttachmentsRepository(ContextFactory)
                ' This attachment is only added, not saved, and has the same link and the Manager
                ' visibility as the stored one.
                attachments.Add(New Models.Documents.Document With {.Id = Guid.NewGuid(), .LinkType = AnhangLinkTypen.KundeProjekt, .LinkUID = linkId, .Name = "Prämien", .Visibility = Sichtbarkeitslevel.Manager})
                ' Asked at Leiter level, neither the stored nor the pending attachment comes back.
                Assert.Empty(attachments.GetAttachments(AnhangLinkTypen.KundeProjekt, linkId, Sichtbarkeitslevel.Leiter))
                ' At Manager level the stored and the pending attachment both come back.
                Assert.Equal(2, attachments.GetAttachments(AnhangLinkTypen.KundeProjekt, linkId, Sichtbarkeitslevel.Manager).Count())
            Finally
                Write(Data.Entity.EntityState.Deleted, {stored})
            End Try
        End Sub

        <Fact>
        Public Sub APlanSearchGivesEachApplicabilityItsBusinessDepartmentWorkplaceAndActivity()
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Bar", .BetriebUID = Guid.NewGuid(), .AbteilungUID = Guid.NewGuid()}
            ' The plan's booking day is a Monday, and its workplace belongs to the business and
            ' department stored above.
            Dim plan As New Pläne With {.PlanUID = Guid.NewGuid(), .Buchungsdatum = #2031-06-02#, .ArbeitsplatzUID = workplace.ArbeitsplatzUID}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .StammbetriebUID = Guid.NewGuid(), .Status = 2}
            Dim applicability As New ADR_Einsetzbarkeiten With {.EinsetzbarkeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .BetriebUID = workplace.BetriebUID,
                                                                .AbteilungUID = workplace.AbteilungUID, .ArbeitsplatzUID = workplace.ArbeitsplatzUID, .TätigkeitUID = Guid.NewGuid(), .Mo = True}
            Dim rows As Object() = {workplace, plan, employment, New ADR With {.MitarbeiterUID = employment.MitarbeiterUID, .Name = "Ried", .Vorname = "Jana", .Rufname = "Jana"}, applicability}
            Store(rows)
            Try
                Dim found = New Employees.Search.SearchEmploymentRepository(ContextFactory).SearchByPlan(plan.PlanUID).Single()
                ' WeekDayInfos is indexed by weekday; the Monday entry holds exactly this one
                ' applicability.
                Dim info = found.WeekDayInfos(DayOfWeek.Monday).Applicabilities.Single()
                Assert.Equal({workplace.BetriebUID, workplace.AbteilungUID, workplace.ArbeitsplatzUID, applicability.TätigkeitUID}, {info.BusinessId, info.DepartmentId, info.WorkplaceId, info.ActivityId})
            Finally
                Write(Data.Entity.EntityState.Deleted, rows)
            End Try
        End Sub
    End Class
End Namespace
