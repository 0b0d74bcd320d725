Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports Repositories.TaskManagement
Imports ViewModels.Services
Imports ViewModels.TaskManagement
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' The task editor, a customer project's tasks and the task board, each on the unit of work
    ''' the program hands it, on MariaDB.
    ''' </summary>
    Public Class TaskViewModelsOnMariaDbTests
        ''' <summary>
        ''' Filled by the fake handler from Handler(); each test that loads data asserts at the end
        ''' that it is empty.
        ''' </summary>
        Private ReadOnly _errors As New List(Of Exception)

        ''' <summary>The program's exception handler; a view model's failure fails the test.</summary>
        Private Function Handler() As IExceptionHandler
            Return New InterfaceFake(Of IExceptionHandler)().Answer("HandleException", Function(args) As Object
                                                                                         _errors.Add(args.OfType(Of Exception).FirstOrDefault)
                                                                                         Return Nothing
                                                                                     End Function).Instance
        End Function

        ''' <summary>
        ''' Each editor gets its own TaskUnitOfWork over the shared context factory. Besides these,
        ''' only the handler, the user and the optional tags command are supplied; tags is Nothing
        ''' unless the caller gives one.
        ''' </summary>
        Private Function NewEditor(user As Guid, Optional tags As ITagsCommand = Nothing) As EditTaskViewModel
            Return New EditTaskViewModel(Contexts.ContextFactory, New TaskUnitOfWork(Contexts.ContextFactory), Handler(), Nothing, user, 0, Nothing, Nothing, Nothing,
                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, tagsCommand:=tags)
        End Function

        ''' <summary>Waits for the details that a load goes on reading after it returns.</summary>
        Private Shared Async Function Settled(viewModel As ViewModels.ViewModelBase) As Task
            ' Polls IsBusy every 50 ms for at most 200 rounds, about ten seconds, and then returns
            ' without failing. The asserts that follow show whether loading finished.
            For i = 1 To 200
                If Not viewModel.IsBusy Then Return
                Await Task.Delay(50)
            Next
        End Function

        ''' <summary>
        ''' Creates a new task in the editor for a user with a stored standard state. The task must
        ''' get that state, save without pending changes and read back with its name and a single
        ''' Erstellt history entry.
        ''' </summary>
        <Fact>
        Public Async Function NewTaskIsSavedInTheStandardStateWithItsCreatedEntryAndReadsBack() As Task
            Dim user = Guid.NewGuid()
            ' IstStandard marks this state as the one the new task is expected to receive.
            Dim standard As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Neu", .Typ = StatuswerteTypen.Task, .IstStandard = True, .SortId = -1000000}
            Store(standard, New ADR_Beschäftigungen With {.BeschäftigungUID = user, .MitarbeiterUID = Guid.NewGuid()})
            Dim taskId As Guid
            Try
                ' Using disposes the editor before a separate unit of work reads the task back.
                Using editor = NewEditor(user)
                    Await editor.LoadNewTaskAsync(New Models.Tasks.NewTaskData With {.Name = "Zaun streichen", .Kind = TaskArten.Task, .CreatorEmploymentUID = user, .EditorUID = user})
                    Await Settled(editor)
                    ' The id is kept outside the Using so that the Finally block can remove the
                    ' task and the rows linked to it.
                    taskId = editor.Task.TaskUID
                    Assert.Equal(standard.StatusUID, editor.TaskStateUID)
                    Await editor.SaveAsync()
                    Assert.False(editor.HasUnsavedChanges)
                End Using
                Dim work As New TaskUnitOfWork(Contexts.ContextFactory)
                Assert.Equal("Zaun streichen", work.Tasks.GetTask(taskId).Name)
                ' Exactly one history entry must exist, and its action must be Erstellt.
                Assert.Equal(TaskHistorieAktionen.Erstellt, work.HistoryEntries.GetEntries(taskId).Single().Action)
                Assert.Empty(_errors)
            Finally
                ' Rows linked to the task by LinkUID go first, then the task, the state and the
                ' employment.
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = taskId)
                RemoveRows(Function(c) c.LesevermerkeSet, Function(x) x.LinkUID = taskId)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = taskId)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = standard.StatusUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = user)
            End Try
        End Function

        ''' <summary>
        ''' Loads a stored task, renames it, picks a state and a type from the editor's lists, sets
        ''' a deadline, adds a tag and saves. A second editor must read all of these back, with one
        ''' StatusGewechselt history entry.
        ''' </summary>
        <Fact>
        Public Async Function EditedTaskReadsBackWithTheStateAndTypePickedFromItsListsAndItsTag() As Task
            Dim user = Guid.NewGuid()
            Dim done As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Erledigt", .Typ = StatuswerteTypen.Task}
            Dim kind As New Typen With {.TypUID = Guid.NewGuid(), .Bezeichnung = "Wartung", .Typ = TypTypen.Tasks}
            Dim tag As New Tags With {.TagUID = Guid.NewGuid(), .Bezeichnung = "Kunde wartet", .Farbe = 5}
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Heizung", .Art = TaskArten.Task, .BearbeiterUID = user, .ErstelltAm = Date.Now}
            Store(done, kind, tag, task)
            ' The tags command fake offers the one stored tag as TagData, so AddTagsAsync has
            ' exactly this tag to add.
            Dim tags = New InterfaceFake(Of ITagsCommand)().Answer("GetTags", Function(args) {New Models.TagsManagement.TagData With {.TagUID = tag.TagUID, .Name = tag.Bezeichnung}}).Instance
            Try
                Using editor = NewEditor(user, tags)
                    Await editor.LoadTaskAsync(task.TaskUID)
                    Await Settled(editor)
                    editor.TaskName = "Heizung entlüften"
                    ' State and type are picked by name from the editor's own lists, so those
                    ' lists must contain the stored rows; Single fails on none or duplicates.
                    editor.TaskStateUID = editor.States.Single(Function(s) s.Name = "Erledigt").Value
                    editor.TaskTypeUID = editor.Types.Single(Function(s) s.Name = "Wartung").Value
                    editor.TaskDeadline = #2031-03-04#
                    editor.AddTagsAsync()
                    Await editor.SaveAsync()
                End Using
                ' This editor gets no tags command and reloads from the database, so every assert
                ' reads what the first editor saved.
                Using again = NewEditor(user)
                    Await again.LoadTaskAsync(task.TaskUID)
                    Await Settled(again)
                    Assert.Equal("Heizung entlüften", again.TaskName)
                    Assert.Equal(done.StatusUID, again.TaskStateUID)
                    Assert.Equal(kind.TypUID, again.TaskTypeUID)
                    Assert.Equal(#2031-03-04#, again.TaskDeadline.Value)
                    Assert.Equal({"Kunde wartet"}, again.Tags.Select(Function(t) t.TagName))
                    ' The state change is the single history entry expected; the name, type,
                    ' deadline and tag changes add none.
                    Assert.Equal(TaskHistorieAktionen.StatusGewechselt, again.HistoryEntries.Single().Action)
                End Using
                Assert.Empty(_errors)
            Finally
                RemoveRows(Function(c) c.TaskTagsSet, Function(x) x.TaskUID = task.TaskUID)
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = task.TaskUID)
                RemoveRows(Function(c) c.LesevermerkeSet, Function(x) x.LinkUID = task.TaskUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = task.TaskUID)
                RemoveRows(Function(c) c.TagsSet, Function(x) x.TagUID = tag.TagUID)
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = kind.TypUID)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = done.StatusUID)
            End Try
        End Function

        ''' <summary>
        ''' Two tasks share one weekly repeat. Turning the repeat off on one task must clear only
        ''' that task's link and keep the repeat row for the other. Turning it on again must store
        ''' the editor's new repeat id on the task.
        ''' </summary>
        <Fact>
        Public Async Function RepeatTurnedOffAndOnAgainIsStoredOnTheTaskAndASharedRepeatStaysForTheOtherTask() As Task
            Dim user = Guid.NewGuid()
            Dim repeat As New Repeats With {.RepeatUID = Guid.NewGuid(), .IntervalTyp = RepeatIntervallTypen.Wochen, .Intervall = 1, .Start = #2031-03-03#, .Ende = #2031-06-30#}
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Müll rausbringen", .Art = TaskArten.Task, .BearbeiterUID = user, .ErstelltAm = Date.Now, .RepeatUID = repeat.RepeatUID}
            Dim other As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Altpapier", .Art = TaskArten.Task, .BearbeiterUID = user, .ErstelltAm = Date.Now, .RepeatUID = repeat.RepeatUID}
            Store(repeat, task, other)
            Dim newRepeat As Guid
            Try
                Using editor = NewEditor(user)
                    Await editor.LoadTaskAsync(task.TaskUID)
                    Await Settled(editor)
                    ' The save must clear RepeatUID on this task while other keeps
                    ' repeat.RepeatUID, and the repeat row itself must stay.
                    editor.HasRepeat = False
                    Await editor.SaveAsync()
                End Using
                Dim work As New TaskUnitOfWork(Contexts.ContextFactory)
                Assert.Null(work.Tasks.GetTask(task.TaskUID).RepeatUID)
                Assert.Equal(repeat.RepeatUID, work.Tasks.GetTask(other.TaskUID).RepeatUID)
                ' The repeat row is checked directly in a context from the factory.
                Using context = Contexts.ContextFactory.Invoke()
                    Assert.NotNull(context.RepeatsSet.Find(repeat.RepeatUID))
                End Using

                Using editor = NewEditor(user)
                    Await editor.LoadTaskAsync(task.TaskUID)
                    Await Settled(editor)
                    ' Turning the repeat back on gives the editor a Repeat whose id is read before
                    ' saving; the saved task must point to that id.
                    editor.HasRepeat = True
                    newRepeat = editor.Repeat.RepeatUID
                    Await editor.SaveAsync()
                End Using
                Assert.Equal(newRepeat, New TaskUnitOfWork(Contexts.ContextFactory).Tasks.GetTask(task.TaskUID).RepeatUID)
                Assert.Empty(_errors)
            Finally
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = task.TaskUID)
                RemoveRows(Function(c) c.LesevermerkeSet, Function(x) x.LinkUID = task.TaskUID OrElse x.LinkUID = other.TaskUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = task.TaskUID OrElse x.TaskUID = other.TaskUID)
                ' The predicate covers the shared repeat as well as the one created by the second
                ' edit.
                RemoveRows(Function(c) c.RepeatsSet, Function(x) x.RepeatUID = repeat.RepeatUID OrElse x.RepeatUID = newRepeat)
            End Try
        End Function

        ''' <summary>
        ''' A customer project with one member employment and two of its tasks, one with a type and
        ''' high priority and one without a type and with low priority. Loading the projects for
        ''' that member must select the project and list both tasks.
        ''' </summary>
        <Fact>
        Public Async Function CustomerProjectListsItsMembersTasksOfEveryTypeAndPriority() As Task
            ' This employment is the project's only member and is passed to the view model, so
            ' LoadProjectsAsync is expected to select this project.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid()}
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .Bezeichnung = "Kassensystem"}
            Dim kind As New Typen With {.TypUID = Guid.NewGuid(), .Bezeichnung = "Umbau", .Typ = TypTypen.Tasks}
            Dim typed As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Kabel legen", .Art = TaskArten.Task, .KundenprojektUID = project.KundenprojektUID,
                .BearbeiterUID = employment.BeschäftigungUID, .TypUID = kind.TypUID, .Prio = TaskPrioritäten.Hoch, .ErstelltAm = Date.Now}
            Dim untyped As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Kasse aufstellen", .Art = TaskArten.Task, .KundenprojektUID = project.KundenprojektUID,
                .BearbeiterUID = employment.BeschäftigungUID, .Prio = TaskPrioritäten.Niedrig, .ErstelltAm = Date.Now}
            Store(employment, project, kind, typed, untyped,
                  New Kundenprojektteilnehmer With {.ProjektbearbeiterUID = Guid.NewGuid(), .ProjektUID = project.KundenprojektUID, .BeschäftigungUID = employment.BeschäftigungUID})
            Try
                Dim viewModel As New ViewModels.Solrotro.CustomerProjectsViewModel(New Solrotro.SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), employment.BeschäftigungUID,
                                                                                  Handler(), New InterfaceFake(Of IViewModelStringsService)().Instance)
                Await viewModel.LoadProjectsAsync()
                Assert.Equal(project.KundenprojektUID, viewModel.SelectedProject.ProjectUID)
                ' Both names must appear in this order; a filter on type or priority would drop
                ' one of them.
                Assert.Equal({"Kabel legen", "Kasse aufstellen"}, viewModel.Tasks.Select(Function(t) t.Name))
                Assert.Empty(_errors)
            Finally
                RemoveRows(Function(c) c.KundenprojektteilnehmerSet, Function(x) x.ProjektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = kind.TypUID)
                RemoveRows(Function(c) c.KundenprojekteSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
            End Try
        End Function

        ''' <summary>
        ''' Two states, each linked by LinkUID to one bucket of a bucket set, and one project task
        ''' in each state. After the set is chosen and grouping is switched to Bucket, each task
        ''' must carry the bucket of its state.
        ''' </summary>
        <Fact>
        Public Async Function CustomerProjectGroupedByTheChosenBucketSetShowsItsBucketsWithTheirTasks() As Task
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid()}
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .Bezeichnung = "Ladenbau"}
            Dim states = {New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Begonnen", .Typ = StatuswerteTypen.Task},
                          New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "Abgenommen", .Typ = StatuswerteTypen.Task}}
            Dim buckets = {New Buckets With {.BucketUID = Guid.NewGuid(), .Bezeichnung = "Zu tun", .LinkUID = states(0).StatusUID, .SortId = 1},
                           New Buckets With {.BucketUID = Guid.NewGuid(), .Bezeichnung = "Fertig", .LinkUID = states(1).StatusUID, .SortId = 2}}
            Dim bucketSet As New BucketSets With {.SetUID = Guid.NewGuid(), .Bezeichnung = "Ablauf"}
            Dim tasks = {New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Regale", .Art = TaskArten.Task, .KundenprojektUID = project.KundenprojektUID, .StatusUID = states(0).StatusUID,
                             .BearbeiterUID = employment.BeschäftigungUID, .ErstelltAm = Date.Now},
                         New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Theke", .Art = TaskArten.Task, .KundenprojektUID = project.KundenprojektUID, .StatusUID = states(1).StatusUID,
                             .BearbeiterUID = employment.BeschäftigungUID, .ErstelltAm = Date.Now}}
            Store(employment, project, states(0), states(1), buckets(0), buckets(1), bucketSet, tasks(0), tasks(1),
                  New BucketSetBuckets With {.ZuweisungUID = Guid.NewGuid(), .SetUID = bucketSet.SetUID, .BucketUID = buckets(0).BucketUID},
                  New BucketSetBuckets With {.ZuweisungUID = Guid.NewGuid(), .SetUID = bucketSet.SetUID, .BucketUID = buckets(1).BucketUID},
                  New Kundenprojektteilnehmer With {.ProjektbearbeiterUID = Guid.NewGuid(), .ProjektUID = project.KundenprojektUID, .BeschäftigungUID = employment.BeschäftigungUID})
            Try
                Dim viewModel As New ViewModels.Solrotro.CustomerProjectsViewModel(New Solrotro.SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), employment.BeschäftigungUID,
                                                                                  Handler(), New InterfaceFake(Of IViewModelStringsService)().Instance)
                Await viewModel.LoadProjectsAsync()
                ' Choosing the set loads its buckets after the assignment returns. WaitFor waits
                ' for both before the grouping is switched.
                viewModel.SelectedBucketSetId = bucketSet.SetUID
                Await WaitFor(Function() viewModel.Buckets.Count = 2)
                viewModel.SelectedTaskGroupMode = ViewModels.Solrotro.CustomerProjectsViewModel.TasksGroupMode.Bucket
                ' Waits until every task has a bucket and the view model is no longer busy.
                Await WaitFor(Function() viewModel.Tasks.All(Function(t) t.BucketUID.HasValue) AndAlso Not viewModel.IsBusy)
                Assert.Equal({"Zu tun", "Fertig"}, viewModel.Buckets.Select(Function(b) b.Name))
                ' OrderBy on "is in Fertig" sorts False before True, so the Zu tun pair comes
                ' first whatever order the list has. For example, (Regale, Zu tun) sorts before
                ' (Theke, Fertig).
                Assert.Equal({(tasks(0).TaskUID, buckets(0).BucketUID), (tasks(1).TaskUID, buckets(1).BucketUID)},
                             viewModel.Tasks.Select(Function(t) (t.TaskUID, t.BucketUID.GetValueOrDefault())).OrderBy(Function(t) t.Item2 = buckets(1).BucketUID))
                Assert.Empty(_errors)
            Finally
                RemoveRows(Function(c) c.KundenprojektteilnehmerSet, Function(x) x.ProjektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.BucketSetBuckets, Function(x) x.SetUID = bucketSet.SetUID)
                RemoveRows(Function(c) c.BucketSets, Function(x) x.SetUID = bucketSet.SetUID)
                ' The ids are copied into lists so that the cleanup predicates test membership
                ' with Contains.
                Dim bucketIds = buckets.Select(Function(b) b.BucketUID).ToList(), stateIds = states.Select(Function(b) b.StatusUID).ToList()
                RemoveRows(Function(c) c.Buckets, Function(x) bucketIds.Contains(x.BucketUID))
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) stateIds.Contains(x.StatusUID))
                RemoveRows(Function(c) c.KundenprojekteSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
            End Try
        End Function

        ''' <summary>
        ''' Shows one stored task on the task board grouped by state. The column caption must be the
        ''' state's name; selecting the task must load its details; and a new priority must reach
        ''' the database after the unit of work is saved.
        ''' </summary>
        <Fact>
        Public Async Function TaskBoardShowsTheTasksInCaptionedStateColumnsAndStoresTheSelectedTasksNewPriority() As Task
            ' services.Employment is both the task's editor and the employment row stored for it.
            Dim services As New SignedIn()
            Dim folder As New FST_Projekte With {.ProjektUID = Guid.NewGuid(), .Bezeichnung = "Werkstatt"}
            Dim state As New Statuswerte With {.StatusUID = Guid.NewGuid(), .Bezeichnung = "In Arbeit", .Typ = StatuswerteTypen.Task}
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Reifen wechseln", .Art = TaskArten.Task, .ProjektUID = folder.ProjektUID, .StatusUID = state.StatusUID,
                .BearbeiterUID = services.Employment, .ErstelltAm = Date.Now}
            Store(New ADR_Beschäftigungen With {.BeschäftigungUID = services.Employment, .MitarbeiterUID = Guid.NewGuid()}, folder, state, task)
            Dim work As New Solrotro.SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            ' The factory answers only the flat task editor and the posts conversation.
            Dim factory = New InterfaceFake(Of ViewModels.Solrotro.ISolrotroViewModelsFactory)().
                Answer("GetFlatTaskEditViewModel", Function(args) New FlatTaskViewModel()).
                Answer("GetPostsConversationViewModel", Function(args) New ViewModels.Posts.PostConversationViewModel(New Repositories.Posts.PostsRepository(Contexts.ContextFactory))).Instance
            Try
                ' The filter delegate returns a predicate that lets every task through.
                Dim board As New ViewModels.Solrotro.Tasks.TaskBoardViewModel(work, factory, Function() Function(t) True, Nothing, services)
                Await board.Tasks.LoadTasksAsync(New Models.TaskManagement.SmartView With {.TaskGrouping = Models.TaskManagement.TaskGroupings.State})
                Dim shown = board.Tasks.Single(Function(t) t.TaskUID = task.TaskUID)
                ' GroupName must be the Bezeichnung of the task's state.
                Assert.Equal("In Arbeit", shown.GroupName)
                board.SelectedTask = shown
                ' Details load after SelectedTask is set; the wait ends once DetailTask is filled.
                Await WaitFor(Function() board.DetailTask IsNot Nothing)
                Assert.Equal("Reifen wechseln", board.DetailTask.Name)
                ' The change stays in work until work.SaveChanges. A fresh TaskUnitOfWork then
                ' reads the stored priority back.
                board.ChangePrioritiy(TaskPrioritäten.SehrHoch)
                work.SaveChanges()
                Assert.Equal(TaskPrioritäten.SehrHoch, New TaskUnitOfWork(Contexts.ContextFactory).Tasks.GetTask(task.TaskUID).Priority)
            Finally
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = task.TaskUID)
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StatusUID)
                RemoveRows(Function(c) c.FST_ProjekteSet, Function(x) x.ProjektUID = folder.ProjektUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = services.Employment)
            End Try
        End Function

    End Class
End Namespace
