Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro.Companyboard
Imports Repositories.Solrotro
Imports ViewModels.Solrotro.Calendar
Imports Xunit

Namespace DataTests
    ''' <summary>Solrotro's customer project tasks on MariaDB.</summary>
    Public Class SolrotroTests
        ''' <summary>
        ''' One project holds a root task, a subtask under it and a cancelled task; the list shows
        ''' the first two in tree order, and the cancelled one is found only by its ID.
        ''' </summary>
        <Fact>
        Public Sub ProjectTasksAreListedWithStateAndSubtasksHiddenOnesOnlyById()
            Dim projectId = Guid.NewGuid()
            ' The status row supplies the name the listed root task reports as StateName.
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "In Arbeit", .Kürzel = "IA", .SortId = 3, .InternerWert = AufgabenStatusInternals.InArbeit}
            ' The root has a status, a priority and an editor; the editor is what the employee
            ' query below matches.
            Dim root As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Kasse", .Art = TaskArten.Task, .KundenprojektUID = projectId, .StatusUID = state.StatusUID, .Prio = 2, .BearbeiterUID = Guid.NewGuid(), .ErstelltAm = Date.Now}
            Dim subTask As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Drucker", .Art = TaskArten.Task, .KundenprojektUID = projectId, .ParentTaskUID = root.TaskUID, .ErstelltAm = Date.Now}
            ' Anzeigestatus Storniert is what keeps this task out of GetTasks.
            Dim hidden As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Alt", .Art = TaskArten.Task, .KundenprojektUID = projectId, .Anzeigestatus = TaskAnzeigeStatus.Storniert, .ErstelltAm = Date.Now}
            Store(state, root, subTask, hidden)

            Dim tasks As New CustomerProjectTasksRepository(Contexts.ContextFactory)
            ' ToList fixes the results, so rootData below is one of these objects and can be
            ' edited and saved.
            Dim listed = tasks.GetTasks({projectId}).ToList()
            ' Ordering by InternalSort puts the parent before its child.
            Assert.Equal({"Kasse", "Drucker"}, listed.OrderBy(Function(t) t.InternalSort).Select(Function(t) t.Name))
            Dim rootData = listed.Single(Function(t) t.TaskUID = root.TaskUID)
            Assert.Equal("In Arbeit", rootData.StateName)
            ' SubTasksCountTotal counts the one child.
            Assert.Equal(1, rootData.SubTasksCountTotal)
            ' The subtask reports its parent's title as ParentTaskName.
            Assert.Equal("Kasse", listed.Single(Function(t) t.TaskUID = subTask.TaskUID).ParentTaskName)
            ' With loadSubTasks False only the root-level task is listed.
            Assert.Equal({"Kasse"}, tasks.GetTasks({projectId}, loadSubTasks:=False).Select(Function(t) t.Name))
            ' The query asks for the root's editor with priority Hoch; the subtask has no editor
            ' and does not match.
            Dim editorsTasks As New ViewModels.Solrotro.Queries.ProjectTasksQueryEmployeeTasks(root.BearbeiterUID.Value, {Guid.Empty}, {TaskPrioritäten.Hoch})
            Assert.Equal({"Kasse"}, tasks.GetTasks({projectId}, editorsTasks).Select(Function(t) t.Name))
            ' The cancelled task can still be read by its UID, with internalSort passed in.
            Assert.Equal("Alt", tasks.GetTask(hidden.TaskUID, internalSort:=7).Name)

            ' The rename is saved only after MarkAsChanged hands the edited data back to the
            ' repository.
            rootData.Name = "Kasse tauschen"
            tasks.MarkAsChanged(rootData)
            tasks.SaveChanges()
            ' A new repository reads the saved name from the database.
            Assert.Equal("Kasse tauschen", New CustomerProjectTasksRepository(Contexts.ContextFactory).GetTask(root.TaskUID).Name)
        End Sub
        ''' <summary>
        ''' Numbering walks the tree depth first in steps of 10 from 1: root 1, first 11, first's
        ''' own child 21, second 31. firstsOwn is last in the list yet gets 21, so the numbers
        ''' follow the tree and not the list order.
        ''' </summary>
        <Fact>
        Public Sub ProjectTasksNumberASubtasksOwnSubtasksBeforeItsNextSibling()
            Dim root As New Models.Solrotro.ProjectTaskData With {.TaskUID = Guid.NewGuid()}
            Dim first As New Models.Solrotro.ProjectTaskData With {.TaskUID = Guid.NewGuid(), .ParentTaskUID = root.TaskUID}
            Dim second As New Models.Solrotro.ProjectTaskData With {.TaskUID = Guid.NewGuid(), .ParentTaskUID = root.TaskUID}
            Dim firstsOwn As New Models.Solrotro.ProjectTaskData With {.TaskUID = Guid.NewGuid(), .ParentTaskUID = first.TaskUID}
            ' VB needs Call to use a method of a new instance as a statement.
            Call New CustomerProjectTasksRepository(Contexts.ContextFactory).SetTaskInternalSort(New List(Of Models.Solrotro.ProjectTaskData) From {root, first, second, firstsOwn})
            Assert.Equal({1, 11, 21, 31}, {root.InternalSort, first.InternalSort, firstsOwn.InternalSort, second.InternalSort})
        End Sub
        ''' <summary>
        ''' Changes made through the unit of work's task repository are written by the unit of
        ''' work's SaveChanges.
        ''' </summary>
        <Fact>
        Public Sub UnitOfWorkSavesAProjectTaskChangedThroughIt()
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Angebot", .Art = TaskArten.Task, .KundenprojektUID = Guid.NewGuid(), .ErstelltAm = Date.Now}
            Store(task)
            Dim work As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            Dim data = work.CustomerProjectTasks.GetTask(task.TaskUID)
            data.Priority = TaskPrioritäten.Hoch
            work.CustomerProjectTasks.MarkAsChanged(data)
            work.SaveChanges()
            ' The priority is read back through a new unit of work.
            Assert.Equal(TaskPrioritäten.Hoch, New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).CustomerProjectTasks.GetTask(task.TaskUID).Priority)
        End Sub

        ''' <summary>
        ''' One unit of work adds a setting, saves, marks an edit and saves again; the second save
        ''' has to update the row it inserted.
        ''' </summary>
        <Fact>
        Public Sub UnitOfWorkSavesASettingAndLaterItsChange()
            ' LinkUID is a fresh GUID, so the lookup and cleanup below touch only this setting.
            Dim setting As New Models.Common.Setting With {.SettingUID = Guid.NewGuid(), .LinkUID = Guid.NewGuid(), .LinkTyp = EinstellungenLinkTypen.Benutzer, .Typ = CType(2, Einstellungstypen), .Value = "1"}
            Dim work As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            Try
                work.SettingsUnitOfWork.Add(setting)
                work.SaveChanges()
                setting.Value = "2"
                work.SettingsUnitOfWork.MarkAsChanged(setting)
                work.SaveChanges()
                ' The setting is read through a separate SettingsRepository by link type, link UID
                ' and type.
                Assert.Equal("2", New Repositories.Common.SettingsRepository(Contexts.ContextFactory).GetSetting(EinstellungenLinkTypen.Benutzer, setting.LinkUID, setting.Typ).Value)
            Finally
                ' Runs even when the assertion fails.
                RemoveRows(Function(c) c.EinstellungenSet, Function(x) x.LinkUID = setting.LinkUID)
            End Try
        End Sub

        ''' <summary>
        ''' Postponing a post's notification to tomorrow removes it from the employment's current
        ''' notifications.
        ''' </summary>
        <Fact>
        Public Sub APostponedPostIsNoLongerNotifiedAsNew()
            Dim employmentId = Guid.NewGuid()
            Dim post As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Dienstplan", .Art = TaskArten.Feed, .ErstellerUID = Guid.NewGuid(), .ErstelltAm = Date.Now}
            ' The Empfänger row addresses the post to employmentId; without it the employment has
            ' nothing to postpone.
            Store(post, New Empfänger With {.ZuweisungUID = Guid.NewGuid(), .LinkUID = post.TaskUID, .EmpfängerUID = employmentId, .ErstelltAm = Date.Now, .GeändertAm = Date.Now})

            Dim notifications = New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).Notifications
            ' Single() also checks that the post is the employment's only notification before it
            ' is postponed.
            notifications.SetNotificationReminder(notifications.GetNotifications(employmentId).Single(), NotificationType.Normal, Date.Today.AddDays(1))
            Assert.Empty(notifications.GetNotifications(employmentId))
        End Sub

        ''' <summary>
        ''' Both special days are assigned to the employment's home business and department, but
        ''' only the active one is shown.
        ''' </summary>
        <Fact>
        Public Sub CalendarShowsTheActiveSpecialDaysOfTheEmploymentsBusinessAndDepartment()
            Dim services As New SignedIn()
            ' The employment takes the signed-in Employment ID, so the calendar built on these
            ' services finds its home business and department.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = services.Employment, .MitarbeiterUID = Guid.NewGuid(), .StammbetriebUID = Guid.NewGuid(), .StammabteilungUID = Guid.NewGuid()}
            Dim fair As New FST_Sondertage With {.SondertagUID = Guid.NewGuid(), .Bezeichnung = "Messe", .Datum = #2031-05-06#, .Priorität = 1, .Aktiv = True}
            ' Aktiv False is the only thing separating this day from the one above.
            Dim dropped As New FST_Sondertage With {.SondertagUID = Guid.NewGuid(), .Bezeichnung = "Inventur", .Datum = #2031-05-07#, .Aktiv = False}
            Store(employment, fair, dropped,
                  New FST_SondertageZuordnungen With {.SondertagUID = fair.SondertagUID, .BetriebUID = employment.StammbetriebUID, .AbteilungUID = employment.StammabteilungUID},
                  New FST_SondertageZuordnungen With {.SondertagUID = dropped.SondertagUID, .BetriebUID = employment.StammbetriebUID, .AbteilungUID = employment.StammabteilungUID})

            Dim calendar As New CalendarViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), services)
            ' Wait blocks until the month's items are loaded.
            calendar.LoadDayItems(#2031-05-01#, #2031-05-31#).Wait()
            Assert.Equal("Messe", calendar.CalendarItems.GetVisibleItem(#2031-05-06#).Name)
            ' A date with only an inactive special day has no visible item.
            Assert.Null(calendar.CalendarItems.GetVisibleItem(#2031-05-07#))
        End Sub

        ''' <summary>
        ''' The company board lists an employment of the filtered business with its name and default
        ''' mail, and its detail shows only the contact ways visible at the given level.
        ''' </summary>
        <Fact>
        Public Sub CompanyboardListsTheBusinessesEmploymentsWithDefaultContactsAndDetails()
            Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Eva", .Name = "Brandt"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID, .StammbetriebUID = Guid.NewGuid(), .Bezeichnung = "Vertrieb"}
            ' IstStandard makes this the mail reported as DefaultMailContact.
            Dim mail As New Kontaktwege With {.KontaktwegUID = Guid.NewGuid(), .LinkTyp = KontaktLinkTypen.Mitarbeiter, .LinkUID = person.MitarbeiterUID, .Bezeichnung = "Büro", .Wert = "eva@example.org", .Typ = KontaktTypen.Mail, .IstStandard = True}
            ' This contact is marked Leiter, so it is left out of the detail at level Jeder.
            Dim privat As New Kontaktwege With {.KontaktwegUID = Guid.NewGuid(), .LinkTyp = KontaktLinkTypen.Mitarbeiter, .LinkUID = person.MitarbeiterUID, .Bezeichnung = "Privat", .Wert = "0171", .Typ = KontaktTypen.MobilPrivat, .Sichtbarkeitslevel = Sichtbarkeitslevel.Leiter}
            Store(person, employment, mail, privat)

            Dim board = New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).Companyboard
            ' The filter's EmploymentId is a fresh GUID, unrelated to the listed employment;
            ' Businesses selects the home business.
            Dim listed = board.GetEmploymentsList(New CompanyBoardFilter With {.EmploymentId = Guid.NewGuid(), .Businesses = {employment.StammbetriebUID}}).Single()
            ' The name joins Vorname and Name with a space.
            Assert.Equal("Eva Brandt", listed.Name)
            Assert.Equal("eva@example.org", listed.DefaultMailContact)
            Assert.Equal({"Büro"}, board.GetEmploymentDetail(listed, Sichtbarkeitslevel.Jeder).ContactWays.Select(Function(c) c.Name))
        End Sub
        ''' <summary>
        ''' Tasks planned for the employment and meetings it takes part in are merged into one day
        ''' list ordered by start.
        ''' </summary>
        <Fact>
        Public Sub MyDayHoldsTheEmploymentsPlannedTasksAndMeetingsInStartOrder()
            Dim employmentId = Guid.NewGuid()
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Bericht", .Art = TaskArten.Task, .BearbeiterUID = employmentId, .GeplantVon = #2031-06-02 11:00#, .GeplantBis = #2031-06-02 12:00#, .ErstelltAm = Date.Now}
            Dim meeting As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Jour fixe", .Von = #2031-06-02 9:00#, .Bis = #2031-06-02 10:00#}
            ' The meeting reaches the employment only through this participant row.
            Store(task, meeting, New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = meeting.TerminUID, .BeschäftigungUID = employmentId})

            ' The range runs from the start of the day to the start of the next one.
            Dim day = New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing).MyDayAppointment.GetMyDayAppointments(#2031-06-02#, #2031-06-03#, employmentId)
            ' The meeting from 9 to 10 comes before the task from 11 to 12, even though the task
            ' was stored first.
            Assert.Equal({"Jour fixe", "Bericht"}, day.Select(Function(a) a.Titel))
        End Sub
    End Class
End Namespace
