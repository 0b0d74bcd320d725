' Reads worktime records from ADR_ZeitenSet as Worktime models, overlays edits and additions that
' callers have queued in memory, and writes those queued records back on save. Every query goes
' through the shared GetWorktimes(context, query) projection, which joins each row to its
' employment, employee, event, activity, workplace and that workplace's business and department.
' Most readers then drop stored rows whose id is in _changedTimes and append matching queued
' items, so callers see pending state before it is saved. The two interval readers also attach
' correction ids through FillCorrections. Callers queue with Add and MarkAsChanged; SaveChanges
' then updates the changed rows, inserts the new ones and clears both sets.
Imports DynamicInterfaceProxy
Imports Lorvator.DataModels
Imports HumanResourcesEnums
Imports Models.Employees
Imports System.Data.Entity
Imports TableDependency.SqlClient.Base.Enums
Imports TableDependency.SqlClient

Namespace Employees
Public Class WorktimesRepository
    Implements IWorktimesRepository

    ''' <summary>
    ''' Each operation invokes this factory for a fresh context and disposes it at the end, except
    ''' SaveChanges(context), which works on a context the caller owns.
    ''' </summary>
    Private readonly _contextFactory As Func(Of HumanResources.Entities)
    ''' <summary>
    ''' Edited times waiting to be saved; in reads they take precedence over the stored row with the
    ''' same TimeUID.
    ''' </summary>
    Private readonly _changedTimes As New HashSet(Of Worktime)
    ''' <summary>
    ''' Times waiting to be inserted by SaveNewTimes; readers merge them into their results before
    ''' they exist in the database.
    ''' </summary>
    Private readonly _newTimes As New HashSet(Of Worktime)
    ''' <summary>
    ''' A row counts as a correction only if its Einsatztyp is in this set and its Status is in
    ''' _correctionStates, as filtered in FillCorrections.
    ''' </summary>
    Private Shared ReadOnly _correctionTimeEntryTypes() As Integer = {21}
    Private Shared ReadOnly _correctionStates() As Integer = {38, 39}

    Public Sub New(contextFactory As Func(Of HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Nothing is ignored, and so is a time already queued, judged by Worktime's own equality, so
    ''' queuing the same object twice inserts it once.
    ''' </summary>
    Public Sub Add(time As Worktime) Implements IWorktimesRepository.Add
        If time IsNot Nothing AndAlso Not _newTimes.Contains(time) Then
            _newTimes.Add(time)
        End If
    End Sub

    ''' <summary>
    ''' Same rules as Add: Nothing and already-queued times are ignored, and the queued object
    ''' itself is what SaveChangedTimes later copies into the stored row.
    ''' </summary>
    Public Sub MarkAsChanged(time As Worktime) Implements IWorktimesRepository.MarkAsChanged
        If time IsNot Nothing AndAlso Not _changedTimes.Contains(time) Then
            _changedTimes.Add(time)
        End If
    End Sub

    Public Function GetWorktime(id As Guid) As Worktime Implements IWorktimesRepository.GetWorktime
        ' The queued edit is returned in preference to the stored row, so a caller sees its own
        ' unsaved changes.
        Dim changedTime = _changedTimes.Where(Function(x) x.TimeUID = id).FirstOrDefault()
        If changedTime Is Nothing Then
            ' The projection is filtered by TimeUID and the first match is materialised before the
            ' context is disposed; with no match the result is Nothing.
            Using context = _contextFactory.Invoke()
                GetWorktime = GetWorktimes(context).FirstOrDefault(Function(x) x.TimeUID = id)
            End Using
        Else
            GetWorktime = changedTime
        End If
    End Function

    ''' <summary>
    ''' Returns stored, new and changed times whose employment is in employmentIds and whose state
    ''' is in states, within the inclusive interval. When bookingDateAsFilter is True the interval
    ''' is compared with Day, otherwise with WorkStart.
    ''' </summary>
    Public Function GetWorktimes(employmentIds As IEnumerable(Of Guid), states As IEnumerable(Of ZeitenStatusEinsatz), intervalStart As Date, intervalEnd As Date, getDeleted As Boolean, Optional getBreaks As Boolean = False, Optional bookingDateAsFilter As Boolean = True) As IEnumerable(Of Worktime) Implements IWorktimesRepository.GetWorktimes
        ' A Nothing list means no employments were requested, so an empty array is returned
        ' without opening a context.
        If employmentIds Is Nothing Then
            Return New Worktime() {}
        End If
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' Deferred over the set, so each of the three filters below sees the current queued
            ' ids.
            Dim changedTimes = _changedTimes.Select(Function(x) x.TimeUID)
            ' A Nothing states argument becomes an empty set, and since every filter below
            ' requires combinedState.Contains, the call then returns no times at all.
            Dim combinedState = If(states, New ZeitenStatusEinsatz() {})

            ' Stored rows that also sit in _changedTimes are excluded here and re-added from
            ' memory below, so each id appears once with its pending values. Example: Day 1 March
            ' with WorkStart 28 February 22:00 and an interval starting 1 March is included when
            ' filtering by Day but excluded when filtering by WorkStart.
            Dim result = GetWorktimes(context).
                Where(Function(x) Not changedTimes.Contains(x.TimeUID) AndAlso
                                  employmentIds.Contains(x.EmploymentUID) AndAlso
                                  combinedState.Contains(x.State) AndAlso
                                  If(bookingDateAsFilter, x.Day, x.WorkStart) >= intervalStart AndAlso If(bookingDateAsFilter, x.Day, x.WorkStart) <= intervalEnd AndAlso
                                  (getDeleted OrElse Not x.IsDeleted) AndAlso
                                  (getBreaks OrElse Not x.IsBreak)).
                ToList()

            ' Queued new times go through the same filter, minus any whose id is also queued as
            ' changed, since the changed copy is added next.
            result.AddRange(_newTimes.Where(Function(x) Not changedTimes.Contains(x.TimeUID) AndAlso
                                                        employmentIds.Contains(x.EmploymentUID) AndAlso
                                                        combinedState.Contains(x.State) AndAlso
                                                        If(bookingDateAsFilter, x.Day, x.WorkStart) >= intervalStart AndAlso If(bookingDateAsFilter, x.Day, x.WorkStart) <= intervalEnd AndAlso
                                                        (getDeleted OrElse Not x.IsDeleted) AndAlso
                                                        (getBreaks OrElse Not x.IsBreak)).ToList())

            ' Changed times need no id exclusion; they replace the stored rows skipped above.
            result.AddRange(_changedTimes.Where(Function(x) employmentIds.Contains(x.EmploymentUID) AndAlso
                                                            combinedState.Contains(x.State) AndAlso
                                                            If(bookingDateAsFilter, x.Day, x.WorkStart) >= intervalStart AndAlso If(bookingDateAsFilter, x.Day, x.WorkStart) <= intervalEnd AndAlso
                                                            (getDeleted OrElse Not x.IsDeleted) AndAlso
                                                            (getBreaks OrElse Not x.IsBreak)))

            ' Runs after all three sources are merged, while the context is still open, so queued
            ' items also receive their correction ids.
            FillCorrections(context, result)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Stored rows are selected by a predicate on the raw columns (not Storno, not Pause,
    ''' VeranstaltungUID equal to eventId) and materialised through the private overload. Changed
    ''' times then replace their stored versions and queued new times are appended. Correction ids
    ''' are not filled here.
    ''' </summary>
    Public Function GetEventWorktimes(eventId As Guid) As IList(Of Worktime) Implements IWorktimesRepository.GetEventWorktimes
        Dim result = GetWorktimes(Function(x) Not x.Storno AndAlso Not x.Pause AndAlso
                                              x.VeranstaltungUID IsNot Nothing AndAlso
                                              x.VeranstaltungUID.Value = eventId)
        Dim filter = Function(x As Worktime) x.EventUID.HasValue AndAlso
                                             x.EventUID.Value = eventId AndAlso
                                             Not x.IsDeleted
        ' A HashSet makes the RemoveAll and the new-times check constant-time lookups per item.
        Dim changedIds = New HashSet(Of Guid)(_changedTimes.Select(Function(x) x.TimeUID))
        result.RemoveAll(Function(x) changedIds.Contains(x.TimeUID))
        result.AddRange(_changedTimes.Where(filter))

        ' A new time that is also queued as changed is skipped, because its changed copy was
        ' already added by the previous line.
        result.AddRange(_newTimes.Where(Function(x) filter(x) AndAlso Not changedIds.Contains(x.TimeUID)))
        Return result
    End Function

    ''' <summary>
    ''' Reads only stored rows; queued new or changed times are not merged, so the result reflects
    ''' the database as last saved.
    ''' </summary>
    Public Function GetWorktimes(ids As IEnumerable(Of Guid)) As IList(Of Worktime) Implements IWorktimesRepository.GetWorktimes
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            Return GetWorktimes(context).Where(Function(s) ids.Contains(s.TimeUID)).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Returns times whose business and department are both in the given lists and whose Day lies
    ''' in the inclusive interval. Business and department come from the time's workplace in the
    ''' projection, so a time without a workplace carries Guid.Empty for both.
    ''' </summary>
    Public Function GetWorktimes(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, Optional getDeleted As Boolean = False) As IList(Of Worktime) Implements IWorktimesRepository.GetWorktimes
        ' An empty or Nothing list on either side returns an empty array before any query, since
        ' the filter needs a match in both lists.
        If businesses Is Nothing OrElse businesses.Count() = 0 OrElse departments Is Nothing OrElse departments.Count() = 0 Then
            Return New Worktime() {}
        End If
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            Dim result = GetWorktimes(context).Where(Function(time) businesses.Contains(time.BusinessUID) AndAlso
                                                                    departments.Contains(time.DepartmentUID) AndAlso
                                                                    time.Day <= intervalEnd AndAlso
                                                                    time.Day >= intervalStart AndAlso
                                                                    (getDeleted OrElse Not time.IsDeleted)).ToList()
            ' Stored rows are queried first and the changed ids are removed afterwards in memory,
            ' unlike the employment overload, which excludes them inside the query.
            Dim changedTimes = New HashSet(Of Guid)(_changedTimes.Select(Function(x) x.TimeUID))
            result.RemoveAll(Function(x) changedTimes.Contains(x.TimeUID))

            ' The same conditions as the query above, applied in memory to the queued sets so that
            ' new and changed times are selected the same way as stored ones.
            Dim filter = Function(time As Worktime) businesses.Contains(time.BusinessUID) AndAlso
                                                    departments.Contains(time.DepartmentUID) AndAlso
                                                    time.Day <= intervalEnd AndAlso
                                                    time.Day >= intervalStart AndAlso
                                                    (getDeleted OrElse Not time.IsDeleted)

            result.AddRange(_newTimes.Where(filter))
            result.AddRange(_changedTimes.Where(filter))
            FillCorrections(context, result)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Materialises with ToList inside the Using block; returning the deferred query instead would
    ''' leave it bound to a disposed context.
    ''' </summary>
    Private Function GetWorktimes(query As Linq.Expressions.Expression(Of Func(Of HumanResources.ADR_Zeiten, Boolean))) As List(Of Worktime)
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            Return GetWorktimes(context, query).ToList()
        End Using
    End Function

    ''' <summary>
    ''' All stored worktimes as models.
    ''' </summary>
    Private Shared Function GetWorktimes(context As HumanResources.Entities) As IQueryable(Of Worktime)
        ' A predicate that is always True turns the filtered projection into an unfiltered one.
        Return GetWorktimes(context, Function(x) True)
    End Function

    ''' <summary>
    ''' The stored worktimes that match a query on their rows, the reverse of the mapping
    ''' SaveNewTimes writes, with the names of their employment, event, activity and workplace.
    ''' </summary>
    Private Shared Function GetWorktimes(context As HumanResources.Entities, query As Linq.Expressions.Expression(Of Func(Of HumanResources.ADR_Zeiten, Boolean))) As IQueryable(Of Worktime)
        ' Each Group Join followed by DefaultIfEmpty is a left join, so a time with no employment,
        ' event, activity or workplace is still returned. Missing text columns come back as
        ' Nothing, while value members such as colours, sort ids and UIDs fall back to 0 or
        ' Guid.Empty through the explicit null checks. WorkStart takes GerundetVon and falls back
        ' to ErfasstVon, and PerformancesCount is a per-row count subquery.
        Return From x In context.ADR_ZeitenSet.Where(query)
               Group Join employment In context.ADR_BeschäftigungenSet On x.BeschäftigungUID Equals employment.BeschäftigungUID Into employments = Group
               From employment In employments.DefaultIfEmpty()
               Group Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID Into employees = Group
               From employee In employees.DefaultIfEmpty()
               Group Join [event] In context.EventsSet On x.VeranstaltungUID Equals [event].EventUID Into events = Group
               From [event] In events.DefaultIfEmpty()
               Group Join activity In context.FST_TätigkeitenSet On x.TätigkeitUID Equals activity.TätigkeitUID Into activities = Group
               From activity In activities.DefaultIfEmpty()
               Group Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID Into workplaces = Group
               From workplace In workplaces.DefaultIfEmpty()
               Group Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID Into businesses = Group
               From business In businesses.DefaultIfEmpty()
               Group Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID Into departments = Group
               From department In departments.DefaultIfEmpty()
               Select New Worktime With {
                   .TimeUID = x.ZeitUID,
                   .HappeningUID = x.HappeningUID,
                   .ShiftUID = x.SchichtUID,
                   .TimeTypeUID = x.ZeittypUID,
                   .ParentUID = x.ParentUID,
                   .ChangedAt = x.Geändert,
                   .ChangedByUID = x.GeändertVonUID,
                   .CostsFactor = x.Kosten,
                   .CreatedAt = x.Erstellt,
                   .CreatedByUID = x.ErstelltVonUID,
                   .Day = x.Buchungsdatum,
                   .EmploymentState = CType(x.MitarbeiterAktion, ZeitenMitarbeiterAktion),
                   .IsBreak = x.Pause,
                   .IsDeleted = x.Storno,
                   .Note = x.Notiz,
                   .PerformancesCount = context.ADR_Zeiten_LeistungenSet.Count(Function(p) p.ZeitUID = x.ZeitUID),
                   .State = CType(x.Status, ZeitenStatusEinsatz),
                   .WageFactor = x.Grundlohn,
                   .EmploymentUID = x.BeschäftigungUID,
                   .EmploymentNickname = employee.Rufname,
                   .EventUID = x.VeranstaltungUID,
                   .EventName = [event].Bezeichnung,
                   .EventColor = If([event] Is Nothing, 0, [event].Farbe),
                   .PlanUID = x.PlanUID,
                   .PlanStart = x.PlanVon,
                   .PlanEnd = x.PlanBis,
                   .PlanBreak = x.Planpause,
                   .PlanHours = x.PlanStd,
                   .WorkEnd = x.GerundetBis,
                   .WorkStart = If(x.GerundetVon, x.ErfasstVon),
                   .Break = x.Pausendauer,
                   .WorkedHours = x.GerundetStd,
                   .StampedStart = x.ErfasstVon,
                   .StampedEnd = x.ErfasstBis,
                   .StampedBreak = x.Stempelpause,
                   .StampedHours = x.ErfasstStd,
                   .ActivityUID = If(x.TätigkeitUID, Guid.Empty),
                   .ActivityColor = If(activity Is Nothing, 0, activity.Farbe),
                   .ActivityName = activity.Bezeichnung,
                   .ActivityShortname = activity.Kürzel,
                   .ActivitySortId = If(activity Is Nothing, 0, activity.SortId),
                   .BusinessUID = If(business Is Nothing, Guid.Empty, business.BetriebUID),
                   .BusinessColor = If(business Is Nothing, 0, business.Farbe),
                   .BusinessName = business.Bezeichnung,
                   .BusinessShortname = business.Kürzel,
                   .BusinessSortId = If(business Is Nothing, 0, business.SortId),
                   .DepartmentUID = If(department Is Nothing, Guid.Empty, department.AbteilungUID),
                   .DepartmentColor = If(department Is Nothing, 0, department.Farbe),
                   .DepartmentName = department.Bezeichnung,
                   .DepartmentShortname = department.Kürzel,
                   .DepartmentSortId = If(department Is Nothing, 0, department.SortId),
                   .WorkplaceUID = If(x.ArbeitsplatzUID, Guid.Empty),
                   .WorkplaceColor = If(workplace Is Nothing, 0, workplace.Farbe),
                   .WorkplaceName = workplace.Bezeichnung,
                   .WorkplaceShortname = workplace.Kürzel,
                   .WorkplaceSortId = If(workplace Is Nothing, 0, workplace.SortId)}
    End Function

    ''' <summary>
    ''' Sets CorrectionIds on each given time to the ids of the correction rows whose ParentUID is
    ''' that time's TimeUID. The worktimes must be a materialised collection, such as the Lists the
    ''' callers pass, so the assignments land on the objects returned.
    ''' </summary>
    Private Sub FillCorrections(context As HumanResources.Entities, worktimes As IEnumerable(Of Worktime))
        ' Holds every given time's id, not only changed ones; it becomes the list of parent ids in
        ' the query.
        Dim changedIds = worktimes.Select(Function(s) s.TimeUID)

        ' Rows with an empty ParentUID are excluded even if Guid.Empty were among the ids.
        Dim correctionsForQuery = From correction In context.ADR_ZeitenSet
                                  Where _correctionTimeEntryTypes.Contains(correction.Einsatztyp) AndAlso
                                        correction.ParentUID <> Guid.Empty AndAlso
                                        changedIds.Contains(correction.ParentUID) AndAlso
                                        _correctionStates.Contains(correction.Status)

        ' Only the parent/correction id pairs are fetched; grouping into the dictionary happens in
        ' memory after ToList.
        Dim correctionsFor = (From correction In correctionsForQuery
                             Select TimeUID = correction.ParentUID, CorrectionUID = correction.ZeitUID).
                             ToList().
                             GroupBy(Function(s) s.TimeUID).
                             ToDictionary(Function(k) k.Key, Function(v) v.Select(Function(s) s.CorrectionUID))

        For Each worktime In worktimes
            ' When a time has no corrections, TryGetValue yields Nothing, and that value is
            ' written back, so CorrectionIds becomes Nothing rather than an empty sequence.
            correctionsFor.TryGetValue(worktime.TimeUID, worktime.CorrectionIds)
        Next
    End Sub

    ''' <summary>
    ''' Discards queued work without touching the database; SaveChanges calls this only after a
    ''' successful save.
    ''' </summary>
    Public Sub ClearChanges() Implements IWorktimesRepository.ClearChanges
        _changedTimes.Clear()
        _newTimes.Clear()
    End Sub

    Public Sub SaveChanges() Implements IWorktimesRepository.SaveChanges
        Using context = _contextFactory.Invoke()
            ' Opening the connection up front keeps the row lookups in SaveChangedTimes and the
            ' final save on one connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Reached only if context.SaveChanges succeeds; on an exception both queues stay
            ' intact for another attempt.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Queues updates and inserts on a caller-owned context without saving or clearing; the caller
    ''' must call context.SaveChanges and then ClearChanges, or the same times are written again on
    ''' the next save.
    ''' </summary>
    Public Sub SaveChanges(context As HumanResources.Entities)
        If _changedTimes.Count > 0 Then
            SaveChangedTimes(context)
        End If

        If _newTimes.Count > 0 Then
            SaveNewTimes(context)
        End If
    End Sub

    ''' <summary>
    ''' Loads the tracked stored rows for all changed ids in one query and copies the model values
    ''' onto them. A changed time with no stored row is skipped. Plan, shift, wage, cost and stamped
    ''' columns are not written, so they keep their stored values.
    ''' </summary>
    Private Sub SaveChangedTimes(context As HumanResources.Entities)
        Dim ids = _changedTimes.Select(Function(x) x.TimeUID)
        Dim times = context.ADR_ZeitenSet.Where(Function(x) ids.Contains(x.ZeitUID)).ToDictionary(Function(x) x.ZeitUID, Function(x) x)
        Dim worktime As HumanResources.ADR_Zeiten = Nothing
        For Each changed In _changedTimes
            If times.TryGetValue(changed.TimeUID, worktime) Then
                worktime.ArbeitsplatzUID = changed.WorkplaceUID
                worktime.BeschäftigungUID = changed.EmploymentUID
                worktime.Buchungsdatum = changed.Day
                worktime.Geändert = changed.ChangedAt
                worktime.GeändertVonUID = changed.ChangedByUID
                worktime.Geht = changed.WorkEnd.HasValue
                worktime.GerundetBis = changed.WorkEnd
                ' Hours are rounded to two decimals, for example 08:00 to 16:20 gives 8.333 and
                ' stores 8.33; an open time without WorkEnd stores 0 and is marked Offen.
                worktime.GerundetStd = If(changed.WorkEnd.HasValue, Math.Round((changed.WorkEnd.Value - changed.WorkStart).TotalHours, 2), 0)
                worktime.GerundetVon = changed.WorkStart
                worktime.MitarbeiterAktion = changed.EmploymentState
                worktime.Notiz = changed.Note
                worktime.Offen = Not changed.WorkEnd.HasValue
                worktime.ParentUID = changed.ParentUID
                worktime.Pausendauer = changed.Break
                ' Compared before Status is overwritten; the status user and date are updated only
                ' when the state actually changes.
                Dim stateChanged = worktime.Status <> changed.State
                worktime.Status = changed.State
                worktime.Storno = changed.IsDeleted
                worktime.TätigkeitUID = changed.ActivityUID
                worktime.VeranstaltungUID = changed.EventUID
                worktime.Pause = changed.IsBreak
                If stateChanged Then
                    worktime.StatusBenutzerUID = changed.ChangedByUID
                    worktime.StatusDate = changed.ChangedAt
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps every queued new time to a new row keyed by its TimeUID, so callers must assign the id
    ''' before Add. The status user and date come from the creator and creation time. Kommt is
    ''' always True, while stamped columns are left unset.
    ''' </summary>
    Private Sub SaveNewTimes(context As HumanResources.Entities)
        Dim newTimes = _newTimes.Select(Function(x) New HumanResources.ADR_Zeiten() With {
                            .ArbeitsplatzUID = x.WorkplaceUID,
                            .BeschäftigungUID = x.EmploymentUID,
                            .Buchungsdatum = x.Day,
                            .Erstellt = x.CreatedAt,
                            .ErstelltVonUID = x.CreatedByUID,
                            .Geht = x.WorkEnd.HasValue,
                            .GerundetBis = x.WorkEnd,
                            .GerundetStd = If(x.WorkEnd.HasValue, Math.Round((x.WorkEnd.Value - x.WorkStart).TotalHours, 2), 0),
                            .GerundetVon = x.WorkStart,
                            .Grundlohn = x.WageFactor,
                            .HappeningUID = x.HappeningUID,
                            .Kommt = True,
                            .Kosten = x.CostsFactor,
                            .MitarbeiterAktion = x.EmploymentState,
                            .Notiz = x.Note,
                            .Offen = Not x.WorkEnd.HasValue,
                            .ParentUID = x.ParentUID,
                            .PausenBerücksichtigung = 6,
                            .Pausendauer = x.Break,
                            .Pause = x.IsBreak,
                            .PlanBis = x.PlanEnd,
                            .Planpause = x.PlanBreak,
                            .PlanStd = x.PlanHours,
                            .PlanUID = x.PlanUID,
                            .PlanVon = x.PlanStart,
                            .SchichtUID = x.ShiftUID,
                            .Status = x.State,
                            .StatusBenutzerUID = x.CreatedByUID,
                            .StatusDate = x.CreatedAt,
                            .TätigkeitUID = x.ActivityUID,
                            .VeranstaltungUID = x.EventUID,
                            .ZeittypUID = x.TimeTypeUID,
                            .ZeitUID = x.TimeUID
                            })

        ' Adds the rows to the context only; they are inserted when the caller saves the context.
        context.ADR_ZeitenSet.AddRange(newTimes)
    End Sub

End Class
End Namespace
