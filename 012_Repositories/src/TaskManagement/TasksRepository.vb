#Region "Imports"

Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports HumanResourcesEnums

#End Region

Namespace TaskManagement

    ''' <summary>
    ''' Implements <see cref="ITasksRepository"/> over the Tasks table. Pending additions, edits and
    ''' deletions stay in memory until the unit of work hands its context to SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class TasksRepository
        Implements ITasksRepository, IDataComponent

        ''' <summary>
        ''' Each read opens its own short-lived context from this factory and disposes it before
        ''' returning; pending writes never use it and go through the context handed to
        ''' SaveChanges(Entities) instead.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Tasks with pending edits. Reads hide their stored rows and return these objects instead,
        ''' so a caller sees its unsaved values.
        ''' </summary>
        Private ReadOnly _changedTasks As New HashSet(Of TaskData)
        ''' <summary>
        ''' Ids of stored tasks to be removed. Reads hide any row with one of these ids until the
        ''' changes are cleared.
        ''' </summary>
        Private ReadOnly _deletedTasks As New HashSet(Of Guid)
        ''' <summary>
        ''' Tasks never stored. SaveChanges(Entities) inserts them, and reads add them whenever the
        ''' pending filter matches.
        ''' </summary>
        Private ReadOnly _newTasks As New HashSet(Of TaskData)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory is rejected here, so it cannot fail later inside a read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(task As TaskData) Implements ITasksRepository.Add
            ' A task that is already pending is not added a second time.
            If task IsNot Nothing AndAlso Not _newTasks.Contains(task) Then _newTasks.Add(task)
        End Sub

        ''' <summary>
        ''' A stored task is remembered by id for removal. An unsaved one simply disappears. Either
        ''' way its pending edit is dropped.
        ''' </summary>
        Public Sub Delete(task As TaskData) Implements ITasksRepository.Delete
            If task Is Nothing Then Exit Sub
            ' A task that was never saved only leaves the pending inserts.
            If _newTasks.Contains(task) Then
                _newTasks.Remove(task)
            Else
                _deletedTasks.Add(task.TaskUID)
            End If
            ' Without this, ReadTasks would still return the deleted task through _changedTasks,
            ' and SaveChanges would write its edits.
            _changedTasks.Remove(task)
        End Sub

        Public Sub MarkAsChanged(task As TaskData) Implements ITasksRepository.MarkAsChanged
            ' New tasks are skipped because their insert already carries their current values;
            ' marking the same task again changes nothing.
            If task IsNot Nothing AndAlso Not _newTasks.Contains(task) Then _changedTasks.Add(task)
        End Sub

        Public Sub ClearChanges() Implements ITasksRepository.ClearChanges, Models.IRepository.ClearChanges
            ' Drops every pending change. It runs after the unit of work has saved the context,
            ' because staging alone leaves these sets filled.
            _changedTasks.Clear()
            _deletedTasks.Clear()
            _newTasks.Clear()
        End Sub

        Public Sub SaveChanges() Implements ITasksRepository.SaveChanges, Models.IRepository.SaveChanges
            ' nothing to do, the unit of work's context writes the changes
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' The changes are staged on the unit of work's shared context, so they are written in
            ' the same save as the other components.
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Only stages the pending changes in the given context; the caller saves it and clears.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            ' Loads the stored rows of all edited tasks in one query and overwrites their fields.
            ' An edited task whose row no longer exists is skipped, not inserted.
            If _changedTasks.Count > 0 Then
                Dim uids = _changedTasks.Select(Function(x) x.TaskUID).ToList
                Dim stored = context.TasksSet.Where(Function(x) uids.Contains(x.TaskUID)).ToDictionary(Function(x) x.TaskUID)
                Dim dbTask As Tasks = Nothing
                For Each task In _changedTasks
                    If stored.TryGetValue(task.TaskUID, dbTask) Then FillEntity(dbTask, task)
                Next
            End If
            If _deletedTasks.Count > 0 Then
                ' Ids that have no row match nothing and are ignored.
                context.TasksSet.RemoveRange(context.TasksSet.Where(Function(x) _deletedTasks.Contains(x.TaskUID)).ToList)
            End If
            For Each task In _newTasks
                ' The new row is keyed by the task's own TaskUID, which SetNewTaskInformation
                ' fills when it is empty.
                Dim dbTask As New Tasks With {.TaskUID = task.TaskUID}
                FillEntity(dbTask, task)
                context.TasksSet.Add(dbTask)
            Next
        End Sub

        Public Function GetTask(id As Guid) As TaskData Implements ITasksRepository.GetTask
            ' The same id test serves both stored and pending tasks. The result is Nothing when
            ' neither source has the id.
            Return ReadTasks(Function(x) x.TaskUID = id, Function(x) x.TaskUID = id).FirstOrDefault
        End Function

        Public Function GetTasks(ids As IEnumerable(Of Guid)) As IList(Of TaskData) Implements ITasksRepository.GetTasks
            ' ids must not be Nothing. Calling ToList on Nothing throws ArgumentNullException.
            Dim idList = ids.ToList
            Return ReadTasks(Function(x) idList.Contains(x.TaskUID), Function(x) idList.Contains(x.TaskUID))
        End Function

        Public Function GetCustomerContactTasks(contactId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetCustomerContactTasks
            Dim taskIds As List(Of Guid)
            Using context = _contextFactory()
                ' Only the links that point at a task are read. GetTasks then applies the pending
                ' edits and deletions.
                taskIds = context.KundenKontaktaufnahmenSet.Where(Function(x) x.KontaktaufnahmeUID = contactId AndAlso x.AufgabeUID.HasValue) _
                                                           .Select(Function(x) x.AufgabeUID.Value).ToList
            End Using
            Return GetTasks(taskIds)
        End Function

        Public Function GetEventTasks(eventId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetEventTasks
            Return ReadTasks(Function(x) x.EventUID = eventId, Function(x) x.EventUID = eventId)
        End Function

        Public Function GetEmploymentTasks(employmentId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetEmploymentTasks
            ' The stored editor column and the pending EditorUID are the same field, so pending
            ' tasks are matched by their editor as well.
            Return ReadTasks(Function(x) x.BearbeiterUID = employmentId, Function(x) x.EditorUID = employmentId)
        End Function

        Public Function GetCustomerProjectTasks(projectId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetCustomerProjectTasks
            Return ReadTasks(Function(x) x.KundenprojektUID = projectId, Function(x) x.CustomerProjectId = projectId)
        End Function

        Public Function GetObservedTasks(employmentId As Guid, doneStartDay As Date) As IList(Of TaskData) Implements ITasksRepository.GetObservedTasks
            ' Tasks without a due day are always included. A task due before doneStartDay is left
            ' out.
            Return ReadTasks(Function(x) x.BeobachterUID = employmentId AndAlso (Not x.Fälligkeit.HasValue OrElse x.Fälligkeit >= doneStartDay),
                             Function(x) x.ObserverUID = employmentId AndAlso (Not x.Day.HasValue OrElse x.Day >= doneStartDay))
        End Function

        Public Function GetRoomReservationTasks(reservationId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetRoomReservationTasks
            Return ReadTasks(Function(x) x.RaumreservierungUID = reservationId, Function(x) x.RoomReservationUID = reservationId)
        End Function

        ''' <summary>
        ''' Pending tasks are matched only by their own Day, not by their actions, so a pending task
        ''' enters the list only through its due day.
        ''' </summary>
        Public Function GetMyDayTasks(employmentId As Guid, intervalStart As Date, intervalEnd As Date, includeCreated As Boolean, Optional smartview As SmartView = Nothing) As IList(Of TaskData) Implements ITasksRepository.GetMyDayTasks
            ' A task belongs to the day through its due day or through one of its actions' days.
            Return ReadTasks(Function(x) (x.BearbeiterUID = employmentId OrElse (includeCreated AndAlso x.ErstellerUID = employmentId)) AndAlso
                                 ((x.Fälligkeit >= intervalStart AndAlso x.Fälligkeit <= intervalEnd) OrElse
                                  x.TaskActions.Any(Function(a) a.Fälligkeit >= intervalStart AndAlso a.Fälligkeit <= intervalEnd)),
                             Function(x) (x.EditorUID = employmentId OrElse (includeCreated AndAlso x.CreatorUID = employmentId)) AndAlso
                                 x.Day >= intervalStart AndAlso x.Day <= intervalEnd)
        End Function

        Public Function GetChildTasks(taskId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetChildTasks
            ' Direct children only; grandchildren are not returned.
            Return ReadTasks(Function(x) x.ParentTaskUID = taskId, Function(x) x.ParentUID = taskId)
        End Function

        Public Function GetTasksForRoot(rootId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetTasksForRoot
            Return ReadTasks(Function(x) x.StammTaskUID = rootId, Function(x) x.RootUID = rootId)
        End Function

        ''' <summary>
        ''' The pending filter is Nothing, so the result holds only stored rows that have no pending
        ''' edit or deletion, and unsaved tasks are not added.
        ''' </summary>
        Public Function GetTasks(projects As IEnumerable(Of Guid), contexts As IEnumerable(Of Guid), states As IEnumerable(Of Guid), tags As IEnumerable(Of Guid), stars As IEnumerable(Of Integer), priorities As IEnumerable(Of TaskPrioritäten), sprints As IEnumerable(Of Guid)) As IList(Of TaskData) Implements ITasksRepository.GetTasks
            ' Each list that holds values narrows the result; an empty or missing list does not.
            Dim projectList = If(projects, {}).ToList
            Dim contextList = If(contexts, {}).ToList
            Dim stateList = If(states, {}).ToList
            Dim tagList = If(tags, {}).ToList
            Dim starList = If(stars, {}).ToList
            ' Priorities become Integers so they can be compared with the stored Prio column.
            Dim prioList = If(priorities, {}).Select(Function(p) CInt(p)).ToList
            Dim sprintList = If(sprints, {}).ToList
            ' Nothing means no tag filter. Otherwise it holds every task carrying at least one of
            ' the tags, so tags {A, B} select tasks tagged A or tagged B.
            Dim tagged As List(Of Guid) = Nothing
            If tagList.Count > 0 Then
                Using context = _contextFactory()
                    tagged = context.TaskTagsSet.Where(Function(x) tagList.Contains(x.TagUID)).Select(Function(x) x.TaskUID).ToList
                End Using
            End If
            ' Each condition is true when its list is empty. The kinds of filter are combined with
            ' AND, and the values within one list with OR.
            Return ReadTasks(Function(x) (projectList.Count = 0 OrElse projectList.Contains(x.KundenprojektUID.Value)) AndAlso
                                         (contextList.Count = 0 OrElse contextList.Contains(x.KontextUID.Value)) AndAlso
                                         (stateList.Count = 0 OrElse stateList.Contains(x.StatusUID.Value)) AndAlso
                                         (starList.Count = 0 OrElse starList.Contains(x.Stars)) AndAlso
                                         (prioList.Count = 0 OrElse prioList.Contains(x.Prio)) AndAlso
                                         (sprintList.Count = 0 OrElse sprintList.Contains(x.SprintUID.Value)) AndAlso
                                         (tagged Is Nothing OrElse tagged.Contains(x.TaskUID)), Nothing)
        End Function

        Public Function GetTasks(view As SmartView, userEmploymentId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetTasks
            ' The filter comes from ListTaskRepository.ViewFilter. Pending tasks are not added.
            Return ReadTasks(ListTaskRepository.ViewFilter(view, userEmploymentId), Nothing)
        End Function

        Public Function SearchTasks(searchText As String) As IList(Of TaskData) Implements ITasksRepository.SearchTasks
            ' A plain text search is wrapped into parameters so that both overloads share one
            ' filter.
            Return SearchTasks(New SearchTaskParameters With {.SearchText = searchText})
        End Function

        Public Function SearchTasks(params As SearchTaskParameters) As IList(Of TaskData) Implements ITasksRepository.SearchTasks
            Return ReadTasks(ListTaskRepository.SearchFilter(params), Nothing)
        End Function

        Public Function GetMeetingTasks(meetingId As Guid) As IList(Of TaskData) Implements ITasksRepository.GetMeetingTasks
            Dim taskIds As List(Of Guid)
            Using context = _contextFactory()
                ' The task ids are read from the meeting link table first. GetTasks then applies
                ' the pending changes.
                taskIds = context.TerminTasksSet.Where(Function(x) x.TerminUID = meetingId).Select(Function(x) x.TaskUID).ToList
            End Using
            Return GetTasks(taskIds)
        End Function

        Public Function GetNewTasks(employmentUID As Guid, Optional kinds As IEnumerable(Of TaskArten) = Nothing) As IEnumerable(Of TaskData) Implements ITasksRepository.GetNewTasks
            Dim kindList = If(kinds, {}).Select(Function(k) CInt(k)).ToList
            ' The enum value is converted outside the query so it can be compared with the stored
            ' status Typ.
            Dim newState = CInt(AufgabenStatusInternals.Neu)
            Return ReadTasks(Function(x) x.BearbeiterUID = employmentUID AndAlso x.Statuswerte.Typ = newState AndAlso
                                         (kindList.Count = 0 OrElse kindList.Contains(x.Art)), Nothing)
        End Function

        ''' <summary>
        ''' task must not be Nothing. An existing TaskUID is kept, and CreationDay is set to the
        ''' local time now.
        ''' </summary>
        Public Sub SetNewTaskInformation(task As TaskData) Implements ITasksRepository.SetNewTaskInformation
            If task.TaskUID = Guid.Empty Then task.TaskUID = Guid.NewGuid
            task.CreationDay = Now
            ' The running number continues after the highest one stored or pending.
            Using context = _contextFactory()
                ' The Integer? cast makes Max on an empty table return Nothing instead of
                ' throwing, and that Nothing becomes 0.
                Dim maxId = If(context.TasksSet.Max(Function(x) CType(x.Id, Integer?)), 0)
                ' The pending tasks count too. With a stored maximum of 41 and a pending task
                ' numbered 43, the new Id is 44; with no tasks at all it is 1.
                task.Id = Math.Max(maxId, If(_newTasks.Select(Function(x) CType(x.Id, Integer?)).Max, 0)) + 1
            End Using
        End Sub

        Public Function CreateTaskFromListTask(listTask As ListTask) As TaskData Implements ITasksRepository.CreateTaskFromListTask
            If listTask Is Nothing Then Return Nothing
            ' Returns the full task, including a pending version. The result is Nothing when the
            ' id is unknown.
            Return GetTask(listTask.TaskUID)
        End Function

        Public Function CreateTasksFromListTasks(listTasks As IEnumerable(Of ListTask)) As IList(Of TaskData) Implements ITasksRepository.CreateTasksFromListTasks
            ' List tasks whose task cannot be found are dropped, so the result can be shorter than
            ' the input.
            Return listTasks.Select(Function(x) CreateTaskFromListTask(x)).Where(Function(x) x IsNot Nothing).ToList
        End Function

        Public Function GetUserStoryTasks(storyId As Guid, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of TaskData) Implements ITasksRepository.GetUserStoryTasks
            Dim excluded = If(exclude, {}).ToList
            ' Sub-tasks are left out: only tasks without a parent count.
            Return ReadTasks(Function(x) x.EpicUID = storyId AndAlso Not x.ParentTaskUID.HasValue AndAlso Not excluded.Contains(x.TaskUID), Nothing)
        End Function

        Public Function GetRoadmapContentTasks(roadmapId As Guid, goalIds As IEnumerable(Of Guid), chapterIds As IEnumerable(Of Guid), storyIds As IEnumerable(Of Guid)) As IList(Of TaskData) Implements ITasksRepository.GetRoadmapContentTasks
            Dim goals = If(goalIds, {}).ToList
            Dim chapters = If(chapterIds, {}).ToList
            Dim stories = If(storyIds, {}).ToList
            ' Keeps tasks in the roadmap or in any listed goal or story, then removes those in any
            ' listed chapter. An empty chapter list removes nothing.
            Return ReadTasks(Function(x) (x.RoadmapUID = roadmapId OrElse goals.Contains(x.GoalUID.Value) OrElse stories.Contains(x.EpicUID.Value)) AndAlso
                                         Not chapters.Contains(x.SetUID.Value), Nothing)
        End Function

        ''' <summary>
        ''' The stored tasks that fit <paramref name="where"/>, with pending edits in place of their
        ''' rows and deleted ones left out, plus the pending tasks that fit <paramref name="pending"/>.
        ''' </summary>
        Private Function ReadTasks(where As Expression(Of Func(Of Tasks, Boolean)), pending As Func(Of TaskData, Boolean)) As IList(Of TaskData)
            ' Stored rows with pending edits or deletions are hidden. The edited ones come back as
            ' pending objects if the pending filter matches.
            Dim excluded = _changedTasks.Select(Function(x) x.TaskUID).Union(_deletedTasks).ToList
            Dim result As List(Of TaskData)
            Using context = _contextFactory()
                ' Include loads the status row together with each task. ToList runs the query
                ' first, so ToModel runs in memory and is not translated to SQL.
                result = context.TasksSet.Include("Statuswerte").Where(where).Where(Function(x) Not excluded.Contains(x.TaskUID)).ToList.Select(AddressOf ToModel).ToList
            End Using
            ' Pending tasks are appended after the stored ones, and the combined list is not
            ' sorted.
            If pending IsNot Nothing Then result.AddRange(_changedTasks.Union(_newTasks).Where(pending))
            Return result
        End Function

        Private Shared Function ToModel(x As Tasks) As TaskData
            ' ListTaskRepository.Fill sets the fields shared with list tasks; the detail fields
            ' follow below.
            Dim task = ListTaskRepository.Fill(New TaskData, x)
            With task
                .Step = x.Step : .Privacy = x.Privat : .Day = x.Fälligkeit : .Reminder = x.ErinnerungAm : .SprintSortId = x.SprintSortId
                .PlannedDuration = x.PlanDauerStd : .PlannedDurationDays = x.PlanDauerTage : .Duration = x.IstDauerStd
                .DurationDays = x.IstDauerTage : .PlannedCosts = x.Plankosten : .Costs = x.IstKosten : .Price = x.Preis
                .Text = x.Text : .RTFText = x.RTFText : .HTMLText = x.HTMLText : .TicketId = x.TicketId
                .NotificationLevel = x.NotificationLevel : .StartDate = x.Von : .EndDate = x.Bis
                .PlannedStart = x.GeplantVon : .PlannedEnd = x.GeplantBis
            End With
            Return task
        End Function

        ''' <summary>
        ''' Copies every field, including Id, but not TaskUID. An inserted row gets its key from the
        ''' caller, and a stored row keeps its own.
        ''' </summary>
        Private Shared Sub FillEntity(dbTask As Tasks, x As TaskData)
            dbTask.ProjektUID = x.ProjectUID : dbTask.BetriebUID = x.FactoryUID : dbTask.AbteilungUID = x.DepartmentUID
            dbTask.ErstellerUID = x.CreatorUID : dbTask.KontextUID = x.ContextUID : dbTask.BearbeiterUID = x.EditorUID
            ' An empty parent Guid is stored as NULL, so the task counts as having no parent.
            dbTask.BearbeiterTeamUID = x.TeamUID : dbTask.ParentTaskUID = If(x.ParentUID = Guid.Empty, CType(Nothing, Guid?), x.ParentUID)
            dbTask.StammTaskUID = x.RootUID : dbTask.EpicUID = x.StoryId : dbTask.GoalUID = x.GoalId : dbTask.SetUID = x.ChapterId
            dbTask.EventUID = x.EventUID : dbTask.KundeUID = x.CustomerId : dbTask.SprintUID = x.SprintUID : dbTask.RepeatUID = x.RepeatUID
            dbTask.StatusUID = x.StateUID : dbTask.TypUID = x.TypeUID : dbTask.Titel = x.Name : dbTask.IdPrefix = x.IdPrefix
            dbTask.Id = x.Id : dbTask.Stars = x.Stars : dbTask.Markierung = x.Marker : dbTask.Step = x.Step : dbTask.Prio = x.Priority
            dbTask.ErstelltAm = x.CreationDay : dbTask.Privat = x.Privacy : dbTask.Fälligkeit = x.Day : dbTask.ErinnerungAm = x.Reminder
            dbTask.SprintSortId = x.SprintSortId : dbTask.PlanDauerStd = x.PlannedDuration : dbTask.PlanDauerTage = x.PlannedDurationDays
            dbTask.IstDauerStd = x.Duration : dbTask.IstDauerTage = x.DurationDays : dbTask.Plankosten = x.PlannedCosts
            dbTask.IstKosten = x.Costs : dbTask.Preis = x.Price : dbTask.Text = x.Text : dbTask.RTFText = x.RTFText
            dbTask.HTMLText = x.HTMLText : dbTask.TicketId = x.TicketId : dbTask.Art = x.Kind : dbTask.NotificationLevel = x.NotificationLevel
            dbTask.AnsprechpartnerUID = x.CustomerContactPersonId : dbTask.KundenprojektUID = x.CustomerProjectId : dbTask.Farbe = x.Color
            dbTask.BeobachterUID = x.ObserverUID : dbTask.AssistentUID = x.AssistentUID : dbTask.Von = x.StartDate : dbTask.Bis = x.EndDate
            dbTask.GeplantVon = x.PlannedStart : dbTask.GeplantBis = x.PlannedEnd : dbTask.InMyDayAnzeigen = x.ShowInMyDay
            dbTask.Anzeigestatus = x.VisibilityState : dbTask.RaumreservierungUID = x.RoomReservationUID : dbTask.RoadmapUID = x.RoadmapId
        End Sub

    End Class

End Namespace
