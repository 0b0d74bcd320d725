' Reads jobs and job types from the task store, and stages job edits and new jobs for writing
' back; jobs are task rows of kind Job. Every read opens a fresh context from the factory,
' projects rows into Job or Type objects and materializes the list before that context is
' disposed. Writes happen in two phases: Add and MarkAsChanged only record Job objects in two
' sets, and SaveChanges copies them onto task rows in a context, commits and clears the sets. A
' unit of work can call the context-taking SaveChanges overload and ClearChanges itself to commit
' several repositories together.
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.TaskManagement
Imports ViewModels.TaskManagement.DataAccess

Namespace TaskManagement

    Public Class JobsRepository
        Implements IJobsRepository

        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Pending edits and additions. The hash sets keep each Job once by its own equality and
        ''' hold it until ClearChanges.
        ''' </summary>
        Private _changedJobs As New HashSet(Of Job)
        Private _newJobs As New HashSet(Of Job)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetJob(jobUID As Guid) As Job Implements IJobsRepository.GetJob
            Using context = _contextFactory.Invoke
                ' Reuses the shared projection on a one-row query; an unknown id yields Nothing.
                Return GetJobs(context.TasksSet.Where(Function(x) x.TaskUID = jobUID)).FirstOrDefault
            End Using
        End Function
        Public Function GetTypes() As IEnumerable(Of Type) Implements IJobsRepository.GetTypes
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly

                Dim ts =
                    context _
                        .TypenSet _
                        .Where(Function(type) Not type.Storno AndAlso type.Typ = HumanResourcesEnums.TypTypen.Aufgaben) _
                        .Select(Function(type) New With {
                            type,
                            .icon = If(type.SymbolUID Is Nothing, Nothing, type.Symbole.SymbolKlein)
                        })

                ' ToList runs the query while the context is still open; returning the deferred
                ' query would fail once End Using disposes the context.
                GetTypes = (
                    From t In ts
                    Select New Type With {
                        .Icon = t.icon,
                        .Name = t.type.Bezeichnung,
                        .Shortname = t.type.Kürzel,
                        .SortId = t.type.SortId,
                        .TypeUID = t.type.TypUID
                    }).ToList
            End Using
        End Function

        ''' <summary>
        ''' The jobs (tasks of kind Job) the filter picks: created, edited or observed by its
        ''' employment as it asks, within its creation, deadline and reminder ranges; finished jobs
        ''' and jobs that start later only when it includes them.
        ''' </summary>
        Public Function GetJobs(filter As JobsFilter) As IEnumerable(Of Job) Implements IJobsRepository.GetJobs
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                Dim jobs = context.TasksSet.Where(Function(x) x.Art = HumanResourcesEnums.TaskArten.Job)
                With filter
                    If .EmploymentUID.HasValue Then
                        ' The filter values are copied into locals so the query lambdas capture
                        ' plain values. With only CreatedByEmployment set, a job matches only when
                        ' its creator is the given employment. With all three flags off, the
                        ' condition is false for every row and no jobs come back.
                        Dim id = .EmploymentUID.Value, created = .CreatedByEmployment, edited = .EditedByEmployment, observed = .ObservedByEmployment
                        jobs = jobs.Where(Function(x) (created AndAlso x.ErstellerUID = id) OrElse (edited AndAlso x.BearbeiterUID = id) OrElse (observed AndAlso x.BeobachterUID = id))
                    End If
                    Dim createdFrom = .CreatedFrom, createdTo = .CreatedTo, deadlineFrom = .DeadlineFrom, deadlineTo = .DeadlineTo, reminderFrom = .ReminderFrom, reminderTo = .ReminderTo
                    ' Each bound is inclusive and is applied only when given, so a filter with no
                    ' dates leaves these ranges open.
                    If createdFrom.HasValue Then jobs = jobs.Where(Function(x) x.ErstelltAm >= createdFrom.Value)
                    If createdTo.HasValue Then jobs = jobs.Where(Function(x) x.ErstelltAm <= createdTo.Value)
                    If deadlineFrom.HasValue Then jobs = jobs.Where(Function(x) x.Fälligkeit >= deadlineFrom.Value)
                    If deadlineTo.HasValue Then jobs = jobs.Where(Function(x) x.Fälligkeit <= deadlineTo.Value)
                    If reminderFrom.HasValue Then jobs = jobs.Where(Function(x) x.ErinnerungAm >= reminderFrom.Value)
                    If reminderTo.HasValue Then jobs = jobs.Where(Function(x) x.ErinnerungAm <= reminderTo.Value)
                    ' Jobs with no status row count as unfinished and are kept.
                    If Not .IncludeFinishedJobs Then jobs = jobs.Where(Function(x) x.Statuswerte Is Nothing OrElse x.Statuswerte.InternerWert <> HumanResourcesEnums.AufgabenStatusInternals.Fertig)
                    If Not .IncludeFutureJobs Then
                        ' The current time is taken once so every row is compared against the same
                        ' moment; jobs without a start date always pass.
                        Dim now = Date.Now
                        jobs = jobs.Where(Function(x) Not x.Von.HasValue OrElse x.Von.Value <= now)
                    End If
                End With
                Return GetJobs(jobs)
            End Using
        End Function

        ''' <summary>
        ''' The jobs of the given tasks with their customer, type, state and the count of their
        ''' actions and of those in progress.
        ''' </summary>
        Private Shared Function GetJobs(tasks As IQueryable(Of Tasks)) As List(Of Job)
            ' The counts are part of the projection, so the query computes them without loading
            ' the actions. ActionsInProgress counts only actions with status InArbeit: for three
            ' actions of which one is InArbeit, Actions is 3 and ActionsInProgress is 1.
            Return tasks.Select(Function(x) New Job With {
                .JobUID = x.TaskUID, .Title = x.Titel, .Kind = x.Art, .Deadline = x.Fälligkeit, .JobStart = x.Von, .JobEnd = x.Bis,
                .CustomerUID = x.KundeUID, .CustomerName = x.Kunden.Bezeichnung, .EditorUID = x.BearbeiterUID,
                .TypeUID = x.TypUID, .TypeName = x.Typen.Bezeichnung, .TypeShortname = x.Typen.Kürzel, .TypeIcon = x.Typen.Symbole.SymbolKlein,
                .StateUID = x.StatusUID, .StateName = x.Statuswerte.Bezeichnung, .StateShortname = x.Statuswerte.Kürzel, .StateIcon = x.Statuswerte.Symbole.SymbolKlein,
                .Actions = x.TaskActions.Count,
                .ActionsInProgress = x.TaskActions.Where(Function(a) a.Status = HumanResourcesEnums.TaskActionStatus.InArbeit).Count()}).ToList()
        End Function

        'Add
        Public Sub Add(job As Job) Implements IJobsRepository.Add
            ' A Nothing job is ignored, and adding the same job twice keeps one entry.
            If job Is Nothing Then Exit Sub
            If _newJobs.Contains(job) Then Exit Sub

            _newJobs.Add(job)
        End Sub

        Public Sub MarkAsChanged(job As Job) Implements IJobsRepository.MarkAsChanged
            If job Is Nothing Then Exit Sub
            If _changedJobs.Contains(job) Then Exit Sub

            _changedJobs.Add(job)
        End Sub

        Public Sub ClearChanges()
            _changedJobs.Clear()
            _newJobs.Clear()
        End Sub

        Public Sub SaveChanges() Implements IJobsRepository.SaveChanges
            Using context = _contextFactory.Invoke
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after the commit succeeds; if SaveChanges throws, the pending sets
                ' stay filled so the same changes can be saved again.
                ClearChanges()
            End Using
        End Sub
        ''' <summary>
        ''' Stages both sets on the given context without committing, leaving the commit and
        ''' ClearChanges to the caller.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            SaveChangedJobs(context)
            SaveNewJobs(context)
        End Sub
        Private Sub SaveChangedJobs(context As Entities)
            Dim ids = From job In _changedJobs Select job.JobUID

            With ids
                ' The id list becomes one query for all changed rows, and the result is keyed by
                ' TaskUID for a lookup per job.
                Dim taskItems =
                    context _
                        .TasksSet _
                        .Where(Function(x) .Contains(x.TaskUID)) _
                        .ToDictionary(Function(x) x.TaskUID, Function(x) x)

                Dim taskItem As Tasks = Nothing
                For Each job In _changedJobs
                    ' A changed job whose task row no longer exists is skipped without error.
                    If taskItems.TryGetValue(job.JobUID, taskItem) Then
                        taskItem.BearbeiterUID = job.EditorUID
                        taskItem.Bis = job.JobEnd
                        taskItem.Fälligkeit = job.Deadline
                        taskItem.KundeUID = job.CustomerUID
                        taskItem.StatusUID = job.StateUID
                        taskItem.TaskUID = job.JobUID
                        taskItem.Titel = job.Title
                        taskItem.TypUID = job.TypeUID
                        taskItem.Von = job.JobStart
                    End If
                Next
            End With
        End Sub

        Private Sub SaveNewJobs(context As Entities)
            ' Builds a new task row from each pending job's fields. The rows are only queued on
            ' the context here and are written when the caller commits.
            Dim jobs =
                From job In _newJobs
                Select New Tasks With {
                    .BearbeiterUID = job.EditorUID,
                    .Bis = job.JobEnd,
                    .Fälligkeit = job.Deadline,
                    .KundeUID = job.CustomerUID,
                    .StatusUID = job.StateUID,
                    .TaskUID = job.JobUID,
                    .Titel = job.Title,
                    .TypUID = job.TypeUID,
                    .Von = job.JobStart
                }

            context.TasksSet.AddRange(jobs)
        End Sub

    End Class

End Namespace
