#Region "Imports"

Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement

#End Region

Namespace TaskManagement

    ''' <summary>
    ''' Implements <see cref="IListTaskRepository"/> over the Tasks table, and holds the Tasks row
    ''' mapping and the smart view and search filters that TasksRepository and the task board share.
    ''' </summary>
    Public Class ListTaskRepository
        Implements IListTaskRepository

        ''' <summary>
        ''' Each public method builds its own context from this factory and disposes it before
        ''' returning, so no context outlives a call; subclasses reach the same factory through this
        ''' protected field.
        ''' </summary>
        Protected _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory fails at construction rather than at the first read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Function GetTask(id As Guid) As ListTask Implements IListTaskRepository.GetTask
            Using context = _contextFactory()
                Return GetTask(context, id)
            End Using
        End Function

        Public Function GetTasks(ids As IEnumerable(Of Guid)) As IList(Of ListTask) Implements IListTaskRepository.GetTasks
            ' The ids are copied into a list once, so the caller's sequence is enumerated a single
            ' time and the query captures a list that Entity Framework turns into a SQL IN clause;
            ' a Nothing sequence throws here.
            Dim idList = ids.ToList
            Using context = _contextFactory()
                ' Returning inside Using is sound because ReadListTasks has already run the query
                ' and built every ListTask before the context is disposed.
                Return ReadListTasks(context, Function(x) idList.Contains(x.TaskUID))
            End Using
        End Function

        Public Function GetTasks(view As SmartView, userEmploymentId As Guid) As IList(Of ListTask) Implements IListTaskRepository.GetTasks
            Using context = _contextFactory()
                Return GetTasks(context, view, userEmploymentId)
            End Using
        End Function

        Public Function SearchTasks(parameters As SearchTaskParameters) As IList(Of ListTask) Implements IListTaskRepository.SearchTasks
            Using context = _contextFactory()
                Return ReadListTasks(context, SearchFilter(parameters))
            End Using
        End Function

        ''' <summary>Returns Nothing when no task has this id.</summary>
        Protected Function GetTask(context As Entities, id As Guid) As ListTask
            ' Reads through the same mapping as the list methods, so a single task is filled
            ' exactly like a task in a list.
            Return ReadListTasks(context, Function(x) x.TaskUID = id).FirstOrDefault
        End Function

        Protected Function GetTasks(context As Entities, view As SmartView, userEmploymentId As Guid) As IList(Of ListTask)
            Return ReadListTasks(context, ViewFilter(view, userEmploymentId))
        End Function

        ''' <summary>The same query settings as Entities.SetAsReadOnly, for a context in hand.</summary>
        Protected Shared Sub SetAsReadOnly(configuration As DbContextConfiguration)
            ' With all three off, entities come back as plain objects whose navigation properties
            ' stay empty unless they were included in the query.
            configuration.AutoDetectChangesEnabled = False
            configuration.LazyLoadingEnabled = False
            configuration.ProxyCreationEnabled = False
        End Sub

        Private Shared Function ReadListTasks(context As Entities, where As Expression(Of Func(Of Tasks, Boolean))) As IList(Of ListTask)
            ' Statuswerte is included because Fill reads its InternerWert; the first ToList runs
            ' the SQL, Fill then runs in memory, and the second ToList builds all results before
            ' the caller's context is disposed.
            Return context.TasksSet.Include("Statuswerte").Where(where).ToList.Select(Function(x) Fill(New ListTask, x)).ToList
        End Function

        ''' <summary>
        ''' The tasks of a smart view. Without chosen employments or teams the view shows the user's
        ''' own tasks; each filter set that holds values narrows the result, and so does the deadline
        ''' range.
        ''' </summary>
        Friend Shared Function ViewFilter(view As SmartView, userEmploymentId As Guid) As Expression(Of Func(Of Tasks, Boolean))
            ' Chosen and filter sets are merged, and Nothing counts as empty; Employments {A} with
            ' FilterEditors {B} gives editors {A, B}.
            Dim editors = If(view.Employments, New HashSet(Of Guid)).Union(If(view.FilterEditors, New HashSet(Of Guid))).ToList
            Dim teams = If(view.Teams, New HashSet(Of Guid)).Union(If(view.FilterTeams, New HashSet(Of Guid))).ToList
            ' With no editor or team at all, the view falls back to the tasks assigned to the
            ' user's own employment.
            If editors.Count = 0 AndAlso teams.Count = 0 Then editors.Add(userEmploymentId)
            ' Each filter set becomes a list the expression can capture; an empty list is skipped
            ' by its Count = 0 test below, so it places no limit.
            Dim contexts = If(view.FilterContexts, New HashSet(Of Guid)).ToList
            Dim creators = If(view.FilterCreators, New HashSet(Of Guid)).ToList
            Dim observers = If(view.FilterObservers, New HashSet(Of Guid)).ToList
            Dim projects = If(view.FilterProjects, New HashSet(Of Guid)).ToList
            Dim states = If(view.FilterStates, New HashSet(Of Guid)).ToList
            Dim sprints = If(view.FilterSprints, New HashSet(Of Guid)).ToList
            Dim types = If(view.FilterTypes, New HashSet(Of Guid)).ToList
            Dim customerProjects = If(view.FilterCustomerProjects, New HashSet(Of Guid)).ToList
            ' Without a deadline range, deadlineFrom stays Nothing and the deadline test lets
            ' every task through.
            Dim deadline = view.DeadlineRange?.GetDates
            Dim deadlineFrom = deadline?.StartDate, deadlineTo = deadline?.EndDate
            ' A task matches when its editor or its editing team is in the chosen sets, and then
            ' every non-empty filter must hold too; in SQL, .Value reads the nullable column
            ' directly, so a task with a null editor can still match through its team.
            Return Function(x) (editors.Contains(x.BearbeiterUID.Value) OrElse teams.Contains(x.BearbeiterTeamUID.Value)) AndAlso
                               (contexts.Count = 0 OrElse contexts.Contains(x.KontextUID.Value)) AndAlso
                               (creators.Count = 0 OrElse creators.Contains(x.ErstellerUID)) AndAlso
                               (observers.Count = 0 OrElse observers.Contains(x.BeobachterUID.Value)) AndAlso
                               (projects.Count = 0 OrElse projects.Contains(x.ProjektUID)) AndAlso
                               (states.Count = 0 OrElse states.Contains(x.StatusUID.Value)) AndAlso
                               (sprints.Count = 0 OrElse sprints.Contains(x.SprintUID.Value)) AndAlso
                               (types.Count = 0 OrElse types.Contains(x.TypUID.Value)) AndAlso
                               (customerProjects.Count = 0 OrElse customerProjects.Contains(x.KundenprojektUID.Value)) AndAlso
                               (Not deadlineFrom.HasValue OrElse (x.Fälligkeit >= deadlineFrom AndAlso x.Fälligkeit <= deadlineTo))
        End Function

        ''' <summary>
        ''' Tasks whose title or text holds the search text; each list that is set narrows the
        ''' result, a list left Nothing does not.
        ''' </summary>
        Friend Shared Function SearchFilter(params As SearchTaskParameters) As Expression(Of Func(Of Tasks, Boolean))
            ' A missing search text is searched as the empty string.
            Dim text = If(params.SearchText, String.Empty)
            Dim project = params.FilterProject
            ' Nothing and an empty list differ here: Nothing places no limit, while an empty list
            ' matches no task, as Businesses = {} makes every Contains test false.
            Dim businesses = params.Businesses?.ToList
            Dim departments = params.Departments?.ToList
            ' Excluded tasks default to an empty array, so the final Not Contains test passes
            ' every task when none are given.
            Dim excluded = If(params.ExcludedTasks, {}).ToList
            Dim onlyTasks = params.FilterTasks?.ToList
            Return Function(x) (x.Titel.Contains(text) OrElse x.Text.Contains(text)) AndAlso
                               (Not project.HasValue OrElse x.ProjektUID = project.Value) AndAlso
                               (businesses Is Nothing OrElse businesses.Contains(x.BetriebUID)) AndAlso
                               (departments Is Nothing OrElse departments.Contains(x.AbteilungUID)) AndAlso
                               (onlyTasks Is Nothing OrElse onlyTasks.Contains(x.TaskUID)) AndAlso
                               Not excluded.Contains(x.TaskUID)
        End Function

        ''' <summary>Copies the row's columns that a list task holds into <paramref name="task"/>.</summary>
        Friend Shared Function Fill(Of T As ListTask)(task As T, x As Tasks) As T
            ' Generic over T so a caller filling a ListTask subtype gets the same instance back
            ' with its own type, ready for Select.
            With task
                .TaskUID = x.TaskUID : .ProjectUID = x.ProjektUID : .FactoryUID = x.BetriebUID : .DepartmentUID = x.AbteilungUID
                .CreatorUID = x.ErstellerUID : .ContextUID = x.KontextUID : .EditorUID = x.BearbeiterUID : .TeamUID = x.BearbeiterTeamUID
                ' A null ParentTaskUID becomes Guid.Empty; the other nullable columns are copied
                ' as they are.
                .ParentUID = If(x.ParentTaskUID, Guid.Empty) : .RootUID = x.StammTaskUID : .StoryId = x.EpicUID : .GoalId = x.GoalUID
                .ChapterId = x.SetUID : .EventUID = x.EventUID : .CustomerId = x.KundeUID : .SprintUID = x.SprintUID : .RepeatUID = x.RepeatUID
                .StateUID = x.StatusUID : .TypeUID = x.TypUID : .Name = x.Titel : .IdPrefix = x.IdPrefix : .Id = x.Id : .Stars = x.Stars
                .Marker = x.Markierung : .Priority = x.Prio : .CreationDay = x.ErstelltAm : .Kind = x.Art : .Color = x.Farbe
                .CustomerContactPersonId = x.AnsprechpartnerUID : .CustomerProjectId = x.KundenprojektUID : .ObserverUID = x.BeobachterUID
                .AssistentUID = x.AssistentUID : .ShowInMyDay = x.InMyDayAnzeigen : .VisibilityState = x.Anzeigestatus
                .RoomReservationUID = x.RaumreservierungUID : .RoadmapId = x.RoadmapUID
                ' With no Statuswerte row loaded the state type is 0, cast to the status enum.
                .StateType = CType(If(x.Statuswerte?.InternerWert, 0), HumanResourcesEnums.AufgabenStatusInternals)
            End With
            Return task
        End Function

    End Class

End Namespace
