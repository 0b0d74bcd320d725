Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources

Namespace Solrotro

    Partial Public Class CustomerProjectTasksRepository

        ''' <summary>
        ''' The stored tasks as project tasks, as a query that the callers narrow further in the
        ''' database. Each task carries the bucket of its state in the given bucket set, or in the
        ''' current set (IstAktuell) when none is given; a set that does not exist gives no bucket.
        ''' Without loadSubTasks only tasks without a parent task are read; with onlyVisibleTasks
        ''' tasks whose display state is Storniert (hidden) are left out, as the project's task
        ''' counts leave them out.
        ''' </summary>
        Private Function GetTasks(context As Entities, bucketSetUID As Guid?, loadSubTasks As Boolean, onlyVisibleTasks As Boolean) As IQueryable(Of Models.Solrotro.ProjectTaskData)
            ' A given set key wins; otherwise the first set flagged IstAktuell is looked up at
            ' once, as its own query, so the main query holds a fixed key.
            Dim setId As Guid = If(bucketSetUID, context.BucketSets.Where(Function(s) s.IstAktuell <> 0).Select(Function(s) s.SetUID).FirstOrDefault)
            ' Only the buckets of that set that map task states, since a bucket's LinkUID is
            ' matched with the task's StatusUID below. This stays a query and is composed into the
            ' main one. A state placed in several buckets of the set yields one task row per
            ' bucket.
            Dim buckets = From b In context.Buckets
                          Join a In context.BucketSetBuckets On b.BucketUID Equals a.BucketUID
                          Where a.SetUID = setId AndAlso b.LinkTyp = ScrumBucketLinkTypen.AufgabenStatus
                          Select b
            ' The enum values are held as Integers so the conditions inside the query compare
            ' plain numbers.
            Dim hidden As Integer = TaskAnzeigeStatus.Storniert
            Dim finished As Integer = AufgabenStatusInternals.Fertig

            ' Each From with DefaultIfEmpty is a left join, so a missing state, person, customer,
            ' event, business, department or parent leaves its name Nothing and its sort values 0.
            ' The subtask counts cover every child, whatever its display state: with three
            ' children, one of them in a Fertig state, the totals are 3 and 1. A task without a
            ' customer project gets Guid.Empty.
            Return From t In context.TasksSet
                   Where (loadSubTasks OrElse Not t.ParentTaskUID.HasValue) AndAlso (Not onlyVisibleTasks OrElse t.Anzeigestatus <> hidden)
                   From state In context.StatuswerteSet.Where(Function(s) t.StatusUID.HasValue AndAlso s.StatusUID = t.StatusUID.Value).DefaultIfEmpty()
                   From bucket In buckets.Where(Function(b) t.StatusUID.HasValue AndAlso b.LinkUID = t.StatusUID.Value).DefaultIfEmpty()
                   From creator In context.ADR_BeschäftigungenSet.Where(Function(e) e.BeschäftigungUID = t.ErstellerUID).DefaultIfEmpty()
                   From editor In context.ADR_BeschäftigungenSet.Where(Function(e) t.BearbeiterUID.HasValue AndAlso e.BeschäftigungUID = t.BearbeiterUID.Value).DefaultIfEmpty()
                   From customer In context.KundenSet.Where(Function(c) t.KundeUID.HasValue AndAlso c.KundeUID = t.KundeUID.Value).DefaultIfEmpty()
                   From project In context.KundenprojekteSet.Where(Function(p) t.KundenprojektUID.HasValue AndAlso p.KundenprojektUID = t.KundenprojektUID.Value).DefaultIfEmpty()
                   From [event] In context.EventsSet.Where(Function(v) t.EventUID.HasValue AndAlso v.EventUID = t.EventUID.Value).DefaultIfEmpty()
                   From business In context.FST_BetriebeSet.Where(Function(b) b.BetriebUID = t.BetriebUID).DefaultIfEmpty()
                   From department In context.FST_AbteilungenSet.Where(Function(d) d.AbteilungUID = t.AbteilungUID).DefaultIfEmpty()
                   From parent In context.TasksSet.Where(Function(p) t.ParentTaskUID.HasValue AndAlso p.TaskUID = t.ParentTaskUID.Value).DefaultIfEmpty()
                   Select New Models.Solrotro.ProjectTaskData With {
                       .TaskUID = t.TaskUID, .Name = t.Titel, .Text = t.Text, .SortPrefix = t.IdPrefix, .SortID = t.Id,
                       .Priority = CType(t.Prio, TaskPrioritäten), .Color = t.Farbe, .FolderUID = t.ProjektUID,
                       .Marker = CType(t.Markierung, TaskMarkierungen), .TeamUID = t.BearbeiterTeamUID,
                       .CreatorUID = t.ErstellerUID, .CreatorName = creator.Bezeichnung, .CreatorShortName = creator.SortPrefix, .CreationDate = t.ErstelltAm,
                       .EditorUID = t.BearbeiterUID, .EditorName = editor.Bezeichnung, .EditorShortName = editor.SortPrefix,
                       .StateUID = t.StatusUID, .StateName = state.Bezeichnung, .StateSortID = If(state Is Nothing, 0, state.SortId),
                       .StateInternal = CType(If(state Is Nothing, 0, state.InternerWert), AufgabenStatusInternals),
                       .SprintUID = t.SprintUID, .TypeUID = t.TypUID,
                       .SubTasksCountTotal = context.TasksSet.Count(Function(c) c.ParentTaskUID.HasValue AndAlso c.ParentTaskUID.Value = t.TaskUID),
                       .SubTasksCountCompleted = context.TasksSet.Count(Function(c) c.ParentTaskUID.HasValue AndAlso c.ParentTaskUID.Value = t.TaskUID AndAlso
                                                                          context.StatuswerteSet.Any(Function(s) c.StatusUID.HasValue AndAlso s.StatusUID = c.StatusUID.Value AndAlso s.InternerWert = finished)),
                       .CustomerUID = t.KundeUID, .CustomerName = customer.Bezeichnung,
                       .EventUID = t.EventUID, .EventName = [event].Bezeichnung,
                       .BusinessUID = t.BetriebUID, .BusinessName = business.Bezeichnung,
                       .DepartmentUID = t.AbteilungUID, .DepartmentName = department.Bezeichnung,
                       .CustomerProjectUID = If(t.KundenprojektUID, Guid.Empty), .CustomerProjectName = project.Bezeichnung,
                       .BucketUID = If(bucket Is Nothing, CType(Nothing, Guid?), bucket.BucketUID), .BucketName = bucket.Bezeichnung, .BucketSortID = If(bucket Is Nothing, 0, bucket.SortId),
                       .ParentTaskUID = t.ParentTaskUID, .ParentTaskName = parent.Titel}
        End Function

    End Class

End Namespace
