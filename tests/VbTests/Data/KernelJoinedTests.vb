Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Roadmaps.Chapters
Imports Repositories
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' 012's repositories as its Kernel joins them, on MariaDB: a component system's repositories
    ''' saved in one context, and the repositories the Kernel binds that were written for it.
    ''' </summary>
    Public Class KernelJoinedTests
        ''' <summary>
        ''' Exercises repositories from several areas against the database: the chapters component
        ''' system taken from DCS.Kernel, customers and their projects, task history, the task
        ''' board, the task and meeting units of work, jobs, wishes, remindings and feeds. Most
        ''' tests store raw rows with Store or a repository's SaveChanges and read them back through
        ''' a new repository built from Contexts.ContextFactory. They remove what they stored in
        ''' Finally, dependent rows before the rows they point at. The sub-task ordering test alone
        ''' touches no rows. The assertions mostly check names and counts that the repositories are
        ''' expected to derive by joining related tables.
        ''' </summary>
        <Fact>
        Public Sub ComponentSystemSavesWhatItsRepositoriesStaged()
            ' The Kernel is built over Contexts and asked for the chapters component system, whose
            ' States repository stages the state and whose own SaveChanges writes it.
            Dim system = New DCS.Kernel(Contexts).Get(Of IChaptersDataComponentSystem)()
            Dim state As New Models.Common.State With {.StateUID = Guid.NewGuid(), .Name = "In Arbeit", .ShortName = "IA", .Type = StatuswerteTypen.Task}
            system.States.Add(state)
            system.SaveChanges()
            Try
                ' Reading through a separate StatesRepository shows that the row reached the
                ' database.
                Assert.Equal("In Arbeit", New Common.StatesRepository(Contexts.ContextFactory).GetState(state.StateUID).Name)
            Finally
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StateUID)
            End Try
        End Sub

        <Fact>
        Public Sub CustomerIsFoundByItsContactsNumberInAnyNotation()
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Gärtnerei Linde", .Ort = "Ulm"}
            Dim contact As New Ansprechpartner With {.AnsprechpartnerUID = Guid.NewGuid(), .KundeUID = customer.KundeUID, .Rufname = "Herr Linde"}
            ' The random suffix keeps the number unique per run and always has six digits, because
            ' Next excludes its upper bound.
            Dim number = "+49 731 " & New Random().Next(100000, 999999)
            Store(customer, contact, New AnsprechpartnerKontakte With {.KontakUID = Guid.NewGuid(), .AnsprechpartnerUID = contact.AnsprechpartnerUID, .Typ = 1, .Kontakt = number})
            Try
                ' The search uses the same number in another notation: for "+49 731 123456",
                ' Substring(8) is "123456" and the search text is "0049-731-123456", so the match
                ' is expected to ignore the prefix form and the separators.
                Dim found = New CustomerManagement.CustomerListDataAccess(Contexts.ContextFactory).
                    SearchByContact(New Models.CustomerManagement.ContactSearchFields With {.Telefone = "0049-731-" & number.Substring(8)}).Single()
                Assert.Equal("Gärtnerei Linde", found.CustomerName)
                Assert.Equal("Herr Linde", found.ReferencePartnerName)
                ' ContactInfo is expected to carry the stored notation, not the one searched with.
                Assert.Equal(number, found.ContactInfo)
            Finally
                ' Contacts go first, then the contact person, then the customer, since each row
                ' holds the key of the next.
                RemoveRows(Function(c) c.AnsprechpartnerKontakteSet, Function(x) x.AnsprechpartnerUID = contact.AnsprechpartnerUID)
                RemoveRows(Function(c) c.AnsprechpartnerSet, Function(x) x.AnsprechpartnerUID = contact.AnsprechpartnerUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID)
            End Try
        End Sub

        <Fact>
        Public Sub CustomerProjectNamesItsDefaultParentTaskAndFolder()
            Dim customer As New Kunden With {.KundeUID = Guid.NewGuid(), .Bezeichnung = "Autohaus Nord"}
            Dim parent As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Wartung 2031", .Art = TaskArten.Task, .ErstelltAm = Date.Now}
            Dim folder As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Werkstatt"}
            ' The project names its default parent task and its task folder only by UID; the
            ' repository is expected to resolve both names.
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .KundeUID = customer.KundeUID, .Bezeichnung = "Hebebühne",
                .StandardOberaufgabeUID = parent.TaskUID, .StandardAufgabenprojektUID = folder.ProjektUID}
            Store(customer, parent, folder, project)
            Try
                Dim loaded = New CustomerManagement.CustomerProjectsRepository(Contexts.ContextFactory).GetCustomerProjects(customer.KundeUID, Sichtbarkeitslevel.Jeder, False).Single()
                Assert.Equal("Autohaus Nord", loaded.CustomerName)
                Assert.Equal("Wartung 2031", loaded.DefaultParentTaskName)
                Assert.Equal("Werkstatt", loaded.DefaultTasksProjectName)
            Finally
                ' The project goes first, because it holds the UIDs of the folder, the task and
                ' the customer removed after it.
                RemoveRows(Function(c) c.KundenprojekteSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.FST_ProjekteSet, Function(x) x.ProjektUID = folder.ProjektUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = parent.TaskUID)
                RemoveRows(Function(c) c.KundenSet, Function(x) x.KundeUID = customer.KundeUID)
            End Try
        End Sub

        <Fact>
        Public Sub TaskHistoryNamesTheEmploymentThatWroteIt()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Uwe", .Name = "Rau", .Rufname = "Uwe"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Store(employee, employment)
            Dim taskId = Guid.NewGuid()
            ' The entry carries only the employment's UID; EmploymentName is expected to come from
            ' the employee behind it, Uwe.
            Dim history As New TaskManagement.HistoryEntriesRepository(Contexts.ContextFactory)
            history.Add(New Models.TaskManagement.TaskHistoryEntry With {.HistoryEntryUID = Guid.NewGuid(), .TaskUID = taskId, .EmploymentUID = employment.BeschäftigungUID,
                        .Action = TaskHistorieAktionen.Bearbeitet, .Time = #2031-05-06 10:00#, .Note = "fertig"})
            history.SaveChanges()
            Try
                Dim entry = New TaskManagement.HistoryEntriesRepository(Contexts.ContextFactory).GetEntries(taskId).Single()
                Assert.Equal("Uwe", entry.EmploymentName)
                Assert.Equal(TaskHistorieAktionen.Bearbeitet, entry.Action)
            Finally
                ' The entries are removed by LinkUID = taskId, so the entry's TaskUID is expected
                ' to be stored in that column.
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = taskId)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub

        <Fact>
        Public Sub TaskBoardCountsTheNotesAndFeedsOfATaskAndGroupsItByState()
            ' StatusUID is a fresh id with no state row; grouping by state only needs it to come
            ' back as GroupUID.
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Kasse tauschen", .Art = TaskArten.Task, .StatusUID = Guid.NewGuid(), .ErstelltAm = Date.Now}
            ' The feed is a Tasks row of kind Feed whose VorgängerUID is the task, and the note
            ' links to the task by LinkUID with the task link type; each is expected to be counted
            ' once.
            Dim feed As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Erledigt?", .Art = TaskArten.Feed, .VorgängerUID = task.TaskUID, .ErstelltAm = Date.Now}
            Dim note As New Notizen With {.NotizUID = Guid.NewGuid(), .Titel = "Seriennummer", .LinkTyp = NotizenLinkTypen.Aufgaben, .LinkUID = task.TaskUID, .ErstelltDatum = Date.Now}
            Store(task, feed, note)
            Try
                Dim board As New Solrotro.Tasks.TaskBoardRepository(Contexts.ContextFactory)
                Dim loaded = board.GetTasks({task.TaskUID}, New Models.TaskManagement.SmartView With {.TaskGrouping = Models.TaskManagement.TaskGroupings.State}).Single()
                Assert.Equal("Kasse tauschen", loaded.Name)
                Assert.Equal(1, loaded.FeedsCount)
                Assert.Equal(1, loaded.NotesCount)
                Assert.Equal(task.StatusUID, loaded.GroupUID)
            Finally
                RemoveRows(Function(c) c.NotizenSet, Function(x) x.NotizUID = note.NotizUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = task.TaskUID OrElse x.TaskUID = feed.TaskUID)
            End Try
        End Sub

        <Fact>
        Public Sub TaskBoardOrdersASubtasksOwnSubtasksBeforeItsNextSibling()
            Dim root As New Models.Solrotro.Tasks.BoardTask With {.TaskUID = Guid.NewGuid(), .Name = "Kasse"}
            Dim first As New Models.Solrotro.Tasks.BoardTask With {.TaskUID = Guid.NewGuid(), .ParentUID = root.TaskUID, .Name = "Drucker", .Priority = TaskPrioritäten.Hoch}
            Dim second As New Models.Solrotro.Tasks.BoardTask With {.TaskUID = Guid.NewGuid(), .ParentUID = root.TaskUID, .Name = "Schublade"}
            Dim firstsOwn As New Models.Solrotro.Tasks.BoardTask With {.TaskUID = Guid.NewGuid(), .ParentUID = first.TaskUID, .Name = "Papier"}
            ' The tasks are passed in scrambled order and expected back depth-first: Kasse, then
            ' Drucker, then Drucker's own Papier, then Schublade, so a child's children come
            ' before its next sibling.
            Dim ordered = New Solrotro.Tasks.TaskBoardRepository(Contexts.ContextFactory).OrderTasks({second, firstsOwn, first, root})
            Assert.Equal({"Kasse", "Drucker", "Papier", "Schublade"}, ordered.Select(Function(t) t.Name))
        End Sub

        <Fact>
        Public Sub TaskUnitOfWorkSavesItsRepositoriesTogether()
            Dim taskId = Guid.NewGuid()
            Dim work As New TaskManagement.TaskUnitOfWork(Contexts.ContextFactory)
            ' Version info and the history entry are staged in the unit of work's two repositories
            ' and written by its one SaveChanges.
            work.VersionInfo.Add(New Models.TaskManagement.VersionInfo With {.VersionInfoUID = Guid.NewGuid(), .TaskUID = taskId, .AvailableSinceVersion = "6.0"})
            work.HistoryEntries.Add(New Models.TaskManagement.TaskHistoryEntry With {.HistoryEntryUID = Guid.NewGuid(), .TaskUID = taskId, .Action = TaskHistorieAktionen.Erstellt})
            work.SaveChanges()
            Try
                Dim again As New TaskManagement.TaskUnitOfWork(Contexts.ContextFactory)
                Assert.Equal("6.0", again.VersionInfo.GetTaskInfo(taskId).Single().AvailableSinceVersion)
                Assert.Equal(TaskHistorieAktionen.Erstellt, again.HistoryEntries.GetEntries(taskId).Single().Action)
            Finally
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = taskId)
                RemoveRows(Function(c) c.TaskVersionInfoSet, Function(x) x.TaskUID = taskId)
            End Try
        End Sub

        <Fact>
        Public Sub MeetingSavedThroughItsUnitOfWorkNamesItsCategoryAndOnlyTemplatesAreListedAsSuch()
            ' The colour value 7 is expected to come back unchanged as CategoryColor on the loaded
            ' meeting.
            Dim category As New Kategorien With {.KategorieUID = Guid.NewGuid(), .Bezeichnung = "Team", .Kürzel = "TM", .Farbe = 7}
            Store(category)
            Dim work As New MeetingManagement.MeetingUnitOfWork(Contexts.ContextFactory)
            Dim meeting As New Models.MeetingManagement.Meeting With {.MeetingUID = Guid.NewGuid(), .Title = "Wochenrunde", .Begin = #2031-06-02 9:00#, .End = #2031-06-02 10:00#, .CategoryUID = category.KategorieUID}
            ' Only this meeting has IsTemplate set, so GetMeetingTemplates must list it and not
            ' the other.
            Dim template As New Models.MeetingManagement.Meeting With {.MeetingUID = Guid.NewGuid(), .Title = "Vorlage Runde", .Begin = #2031-06-02 9:00#, .End = #2031-06-02 10:00#, .IsTemplate = TerminIstVorlage.IstVorlage}
            work.Meetings.Add(meeting)
            work.Meetings.Add(template)
            work.SaveChanges()
            Try
                Dim meetings = New MeetingManagement.MeetingUnitOfWork(Contexts.ContextFactory).Meetings
                Dim loaded = meetings.GetMeeting(meeting.MeetingUID)
                Assert.Equal("Wochenrunde", loaded.Title)
                Assert.Equal("Team", loaded.CategoryName)
                Assert.Equal(7, loaded.CategoryColor)
                Dim templates = meetings.GetMeetingTemplates()
                Assert.Contains(templates, Function(m) m.MeetingUID = template.MeetingUID)
                Assert.DoesNotContain(templates, Function(m) m.MeetingUID = meeting.MeetingUID)
            Finally
                RemoveRows(Function(c) c.TermineSet, Function(x) x.TerminUID = meeting.MeetingUID OrElse x.TerminUID = template.MeetingUID)
                RemoveRows(Function(c) c.KategorienSet, Function(x) x.KategorieUID = category.KategorieUID)
            End Try
        End Sub

        <Fact>
        Public Sub JobsOfTheEditorCountTheirActionsInProgress()
            Dim editor = Guid.NewGuid()
            ' The other job has no editor, so filtering on the editor's employment with
            ' EditedByEmployment is expected to return only this job.
            Dim job As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Heizung prüfen", .Art = TaskArten.Job, .BearbeiterUID = editor, .ErstelltAm = Date.Now}
            Dim other As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Fremder Auftrag", .Art = TaskArten.Job, .ErstelltAm = Date.Now}
            ' One action is InArbeit and one Erfasst, giving Actions 2 and ActionsInProgress 1.
            Store(job, other,
                  New TaskActions With {.TaskActionUID = Guid.NewGuid(), .TaskUID = job.TaskUID, .BearbeiterUID = editor, .Titel = "Anfahrt", .Status = TaskActionStatus.InArbeit},
                  New TaskActions With {.TaskActionUID = Guid.NewGuid(), .TaskUID = job.TaskUID, .BearbeiterUID = editor, .Titel = "Bericht", .Status = TaskActionStatus.Erfasst})
            Try
                Dim found = New TaskManagement.JobsRepository(Contexts.ContextFactory).GetJobs(New Models.TaskManagement.JobsFilter With {.EmploymentUID = editor, .EditedByEmployment = True}).Single()
                Assert.Equal("Heizung prüfen", found.Title)
                Assert.Equal(2, found.Actions)
                Assert.Equal(1, found.ActionsInProgress)
            Finally
                RemoveRows(Function(c) c.TaskActionsSet, Function(x) x.TaskUID = job.TaskUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = job.TaskUID OrElse x.TaskUID = other.TaskUID)
            End Try
        End Sub

        <Fact>
        Public Sub WishBookListsTheEmploymentsOnTheDayAndThoseWithAWishWhenAsked()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid(), day = #2031-07-01#
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Lea", .Kürzel = "LE"}
            ' Active starts on 1 January 2031 and has no end, so it covers the searched day of 1
            ' July.
            Dim active As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = business, .StammabteilungUID = department, .Status = 2, .Von = #2031-01-01#}
            ' Left ended on 30 June, the day before the searched day, so without wishes only the
            ' active employment is expected.
            Dim left As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .StammbetriebUID = business, .StammabteilungUID = department, .Status = 2, .Bis = #2031-06-30#}
            ' The wish is on the ended employment for the searched day; asking with True is
            ' expected to add that employment, giving two.
            Store(employee, active, left, New ADR_Wünsche With {.BeschäftigungUID = left.BeschäftigungUID, .Datum = day, .WunschbuchtypUID = Guid.NewGuid()})
            Try
                Dim employments As New Wishes.EmploymentsRepository(Contexts.ContextFactory)
                Assert.Equal({active.BeschäftigungUID}, employments.GetEmployments({business}, {department}, day, False).Select(Function(e) e.EmploymentUID))
                Dim withWishes = employments.GetEmployments({business}, {department}, day, True)
                Assert.Equal(2, withWishes.Count)
                ' Both employments belong to Lea, so the first entry's Nickname is Lea whichever
                ' of them comes first.
                Assert.Equal("Lea", withWishes(0).Nickname)
            Finally
                RemoveRows(Function(c) c.ADR_WünscheSet, Function(x) x.BeschäftigungUID = left.BeschäftigungUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
            End Try
        End Sub

        <Fact>
        Public Sub RemindingIsUnreadUntilReadAndAgainWhenRemindedLater()
            Dim employmentId = Guid.NewGuid()
            Dim remindings As New Remindings.RemindingsRepository(Contexts.ContextFactory)
            ' RemindAt five minutes in the past makes the reminding due when queried with the
            ' current time.
            Dim reminding As New Models.Remindings.Reminding With {.EmploymentId = employmentId, .LinkTyp = NotificationLinkTyp.Task, .LinkUID = Guid.NewGuid(), .RemindAt = Date.Now.AddMinutes(-5)}
            remindings.AddReminding(reminding)
            remindings.SaveChanges()
            Try
                Dim due = New Remindings.RemindingsRepository(Contexts.ContextFactory).GetRemindings(employmentId, Date.Now).Single()
                Assert.False(due.IsRead)
                Dim reader As New Remindings.RemindingsRepository(Contexts.ContextFactory)
                ' The read mark is expected to hide the reminding from the default query.
                reader.AddReadMark(due)
                reader.SaveChanges()
                Assert.Empty(New Remindings.RemindingsRepository(Contexts.ContextFactory).GetRemindings(employmentId, Date.Now))

                Dim again As New Remindings.RemindingsRepository(Contexts.ContextFactory)
                ' getReadRemindings:=True is needed to fetch the reminding now that it is read,
                ' and it is reminded again for one minute from now.
                again.RemindAgain(again.GetRemindings(employmentId, getReadRemindings:=True).Single(), Date.Now.AddMinutes(1))
                again.SaveChanges()
                ' Querying an hour ahead lies past the new reminder time, and the reminding is
                ' expected to be unread again.
                Assert.False(New Remindings.RemindingsRepository(Contexts.ContextFactory).GetRemindings(employmentId, Date.Now.AddHours(1)).Single().IsRead)
            Finally
                ' RemindingUID is never set in this test; the value the object holds by now is
                ' used to find its read marks.
                RemoveRows(Function(c) c.NotificationsProtokolleSet, Function(x) x.LinkUID = reminding.RemindingUID)
                RemoveRows(Function(c) c.ErinnerungenSet, Function(x) x.BeschäftigungUID = employmentId)
            End Try
        End Sub

        <Fact>
        Public Sub FeedCountsItsAnswersAndWhatTheReaderHasRead()
            Dim reader = Guid.NewGuid(), writer = Guid.NewGuid()
            Dim root As New Models.Feeds.Feed With {.FeedUID = Guid.NewGuid(), .Title = "Neue Kasse", .Text = "Ab Montag", .CreatorUID = writer, .CreatedAt = Date.Now}
            ' The answer points to the root as both its RootUID and its AnsweredFeedUID.
            Dim answer As New Models.Feeds.Feed With {.FeedUID = Guid.NewGuid(), .RootUID = root.FeedUID, .AnsweredFeedUID = root.FeedUID, .Title = "Danke", .CreatorUID = writer, .CreatedAt = Date.Now}
            Dim feeds As New Feeds.FeedsRepository(Contexts.ContextFactory)
            feeds.Add(root)
            feeds.Add(answer)
            feeds.SaveChanges()
            ' Only the root gets a read mark from the reader, so the root counts as read and its
            ' one answer as unread, and ReceiversHaveRead is expected to count that single mark.
            Store(New Lesevermerke With {.VermerkUID = Guid.NewGuid(), .BeschäftigungUID = reader, .LinkUID = root.FeedUID, .GelesenAm = Date.Now})
            Try
                Dim loaded = New Feeds.FeedsRepository(Contexts.ContextFactory).GetFeed(reader, root.FeedUID)
                Assert.Equal("Neue Kasse", loaded.Title)
                Assert.True(loaded.HasBeenRead)
                Assert.Equal(1, loaded.Answers)
                Assert.Equal(1, loaded.UnreadAnswers)
                Assert.Equal(1, loaded.ReceiversHaveRead)
            Finally
                RemoveRows(Function(c) c.LesevermerkeSet, Function(x) x.LinkUID = root.FeedUID)
                ' The feeds are removed from TasksSet by their FeedUIDs, so they are expected to
                ' be stored as Tasks rows.
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = root.FeedUID OrElse x.TaskUID = answer.FeedUID)
            End Try
        End Sub

        <Fact>
        Public Sub TaskBoardMovesATaskIntoAStateColumnWithThatStatesSortId()
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Fertig", .Kürzel = "FE", .SortId = 5, .InternerWert = AufgabenStatusInternals.Fertig}
            Store(state)
            Try
                Dim task As New Models.Solrotro.Tasks.BoardTask With {.TaskUID = Guid.NewGuid(), .Name = "Kasse"}
                ' ChangeGroup is expected to copy the state's Bezeichnung and SortId into the
                ' in-memory task's GroupName and GroupSortId.
                Call New Solrotro.Tasks.TaskBoardRepository(Contexts.ContextFactory).ChangeGroup(task, Models.TaskManagement.TaskGroupings.State, state.StatusUID)
                Assert.Equal("Fertig", task.GroupName)
                Assert.Equal(5, task.GroupSortId)
            Finally
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
            End Try
        End Sub
    End Class
End Namespace
