' Reads work-time rows from the database as Worktime objects and merges them with pending
' in-memory edits and additions before returning them. Each public getter builds an Entity
' Framework predicate over ADR_Zeiten. The private GetWorktimes overloads run that predicate
' through joins with workplace, business, department, activity and cost centre, and SetInformation
' then fills in event, employment and shift details. The sets _changedTimes and _newTimes are
' filled by MarkAsChanged, Add and CreateWorktimeFromCorrection, and they persist across calls.
' Most getters drop stored rows whose id is in _changedTimes and append the matching pending
' objects, so an edited time shows its unsaved values. SaveChanges copies the pending objects into
' a caller-supplied context without emptying the sets; ClearChanges does that separately.
Imports System.Data.Entity
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Worktimes
Imports Models.Worktimes.CorrectionRequests
Imports Lorvator.DataModels.HumanResources

Namespace Worktimes

    ''' <summary>
    ''' Holds no open connection between calls. Every read creates a context from the factory and
    ''' disposes it inside a Using block, while the pending sets live as long as the repository
    ''' instance.
    ''' </summary>
    Public Class WorktimesRepository
        Implements IWorktimesRepository

        ''' <summary>
        ''' Called once per read. The contexts it yields are switched to read-only before querying
        ''' and never outlive the method that created them.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Edited times waiting for SaveChanges. Getters treat an object here as replacing the
        ''' stored row with the same Id. Membership uses Worktime's own equality, because HashSet
        ''' relies on Equals and GetHashCode.
        ''' </summary>
        Private _changedTimes As New HashSet(Of Worktime)
        ''' <summary>
        ''' Times created in memory and not yet stored. Getters append them to query results, and
        ''' SaveNewTimes inserts all of them as new ADR_Zeiten rows.
        ''' </summary>
        Private _newTimes As New HashSet(Of Worktime)

        ''' <summary>
        ''' A missing factory fails here rather than at the first read, since every getter depends
        ''' on it.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

#Region "Testing-Extension-Methods"
        ''' <summary>
        ''' Nothing, or an object the set already holds, is ignored, so repeated calls never queue a
        ''' second insert of the same object.
        ''' </summary>
        Public Sub Add(time As Worktime) Implements IWorktimesRepository.Add
            If time IsNot Nothing AndAlso Not _newTimes.Contains(time) Then
                _newTimes.Add(time)
            End If
        End Sub

        ''' <summary>
        ''' Ignores Nothing and objects already marked. Once marked, the object's values win over
        ''' the stored row in every merging getter until ClearChanges.
        ''' </summary>
        Public Sub MarkAsChanged(time As Worktime) Implements IWorktimesRepository.MarkAsChanged
            If time IsNot Nothing AndAlso Not _changedTimes.Contains(time) Then
                _changedTimes.Add(time)
            End If
        End Sub
#End Region

#Region "Worktimes"

#Region "Getter"
        ''' <summary>
        ''' Abrufen der Pausen für die übergebenen Zeiten
        ''' </summary>
        ''' <param name="timeIds"></param>
        ''' <returns></returns>
        Public Function GetBreaks(timeIds As IEnumerable(Of Guid)) As IList(Of Worktime) Implements IWorktimesRepository.GetBreaks
            ' Nothing or an empty id list returns an empty list without touching the database.
            ' Count enumerates timeIds once just for this test.
            If timeIds Is Nothing OrElse timeIds.Count = 0 Then Return New List(Of Worktime)
            ' Stored, non-cancelled break rows whose ParentUID is one of the requested work times.
            ' The query-only overload also leaves out correction-request types.
            Dim breaks = GetWorktimes(Function(x) x.Pause AndAlso Not x.Storno AndAlso timeIds.Contains(x.ParentUID))
            Dim changedTimeIds = New HashSet(Of Guid)(_changedTimes.Select(Function(x) x.Id))
            breaks.RemoveAll(Function(x) changedTimeIds.Contains(x.Id)) ' replace with modified entity
            ' Despite its name, this holds the requested parent ids. It is used as a HashSet so
            ' that the in-memory filters below do constant-time lookups.
            Dim changedParentWorkId = New HashSet(Of Guid)(timeIds)

            ' Adds edited breaks belonging to a requested parent. A ParentId of Guid.Empty, or one
            ' pointing at itself, does not count as a parent. For example, if stored break B has
            ' parent A and an edited copy of B is pending, the stored B was removed above and the
            ' pending B is added here. IsDeleted is not tested for the pending objects.
            breaks.AddRange(_changedTimes.Where(Function(x) x.ParentId <> Guid.Empty _
                                                            AndAlso x.ParentId <> x.Id _
                                                            AndAlso x.IsBreak _
                                                            AndAlso changedParentWorkId.Contains(x.ParentId)))

            ' Unsaved breaks follow the same parent rule, so a break created in memory for a
            ' requested work time is returned before it is saved.
            breaks.AddRange(_newTimes.Where(Function(x) x.ParentId <> Guid.Empty _
                                                        AndAlso x.ParentId <> x.Id _
                                                        AndAlso x.IsBreak _
                                                        AndAlso changedParentWorkId.Contains(x.ParentId)))
            Return breaks
        End Function

        ''' <summary>
        ''' Abrufen einer Zeit
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        Public Function GetWorktime(id As Guid) As Worktime Implements IWorktimesRepository.GetWorktime
            ' Pending edits are searched first and returned as the live object. _newTimes is not
            ' consulted, so an unsaved new time is not found by id.
            Dim worktime = _changedTimes.Where(Function(x) x.Id = id).FirstOrDefault
            If worktime Is Nothing Then
                Using context = _contextFactory()
                    context.SetAsReadOnly()
                    context.Database.Connection.Open()
                    ' Falls back to the stored row through the query-only overload. That overload
                    ' has no Storno test, so a cancelled row is returned, but correction-request
                    ' types are not; the result is Nothing when no row qualifies.
                    Return GetWorktimes(Function(x) x.ZeitUID = id).FirstOrDefault
                End Using
            End If
            Return worktime
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten für die übergebene Veranstaltung
        ''' </summary>
        ''' <param name="eventId"></param>
        ''' <returns></returns>
        Public Function GetEventWorktimes(eventId As Guid) As IList(Of Worktime) Implements IWorktimesRepository.GetEventWorktimes
            ' Stored candidates are non-cancelled, non-break times attached to this event. The
            ' HasValue test keeps rows with no event out before their Value is compared.
            Dim query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)) =
                Function(x) Not x.Storno _
                            AndAlso Not x.Pause _
                            AndAlso x.VeranstaltungUID IsNot Nothing _
                            AndAlso x.VeranstaltungUID.Value = eventId
            ' The correction-request exclusion is composed onto the event predicate before the
            ' query runs.
            Dim times = GetWorktimes(query.AndAlso(WorktimesFilterQuery.GetWorktimesExceptCorrectionRequestsQuery))
            ' Stored rows that have a pending edit are dropped, so each edited time appears once.
            times.RemoveAll(Function(x) _changedTimes.Any(Function(w) w.Id = x.Id))

            ' Appends edited times of the event that are not flagged deleted. Breaks are not
            ' filtered out of the pending objects here, unlike the stored query.
            times.AddRange(_changedTimes.Where(Function(x) x.EventId.HasValue _
                                                           AndAlso x.EventId.Value = eventId _
                                                           AndAlso Not x.IsDeleted))

            ' Unsaved times of the event are appended last, under the same rule as the edits.
            times.AddRange(_newTimes.Where(Function(x) x.EventId.HasValue _
                                                   AndAlso x.EventId.Value = eventId _
                                                   AndAlso Not x.IsDeleted))
            Return times
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten für die übergebenen Veranstaltungen und Tag 
        ''' </summary>
        ''' <param name="eventIds"></param>
        ''' <param name="day"></param>
        ''' <returns></returns>
        Public Function GetEventWorktimes(eventIds As IEnumerable(Of Guid), day As Date) As IList(Of Worktime) Implements IWorktimesRepository.GetEventWorktimes
            ' Nothing or no event ids yields an empty list without a query.
            If eventIds Is Nothing OrElse eventIds.Count = 0 Then Return New List(Of Worktime)
            ' The two date bounds together require Buchungsdatum to equal day exactly, time part
            ' included. A day passed at midnight therefore only matches rows stored at midnight.
            Dim query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)) =
                Function(x) x.VeranstaltungUID.HasValue _
                            AndAlso eventIds.Contains(x.VeranstaltungUID.Value) _
                            AndAlso Not x.Storno _
                            AndAlso Not x.Pause _
                            AndAlso x.Buchungsdatum >= day _
                            AndAlso x.Buchungsdatum <= day
            ' Only rows that are neither cancelled nor breaks reach the list, and correction
            ' requests are excluded as well.
            Dim times = GetWorktimes(query.AndAlso(WorktimesFilterQuery.GetWorktimesExceptCorrectionRequestsQuery))
            ' Removal is skipped when nothing is pending. When edits exist, stored copies of
            ' edited rows are dropped so the pending objects can replace them.
            If Me._changedTimes.Count > 0 Then
                Dim modifiedEvWorktimesIds As HashSet(Of Guid) = New HashSet(Of Guid)(Me._changedTimes.Select(Function(w) w.Id))
                times.RemoveAll(Function(x) modifiedEvWorktimesIds.Contains(x.Id)) 'replace with modified entity
            End If
            ' Pending objects must match the same event set and exact day, and must be neither
            ' deleted nor breaks, mirroring the stored predicate.
            If _changedTimes.Count > 0 OrElse _newTimes.Count > 0 Then
                times.AddRange(_newTimes.Where(Function(x) x.EventId.HasValue AndAlso eventIds.Contains(x.EventId.Value) AndAlso Not x.IsDeleted AndAlso Not x.IsBreak AndAlso x.Day >= day AndAlso x.Day <= day))
                times.AddRange(_changedTimes.Where(Function(x) x.EventId.HasValue AndAlso eventIds.Contains(x.EventId.Value) AndAlso Not x.IsDeleted AndAlso Not x.IsBreak AndAlso x.Day >= day AndAlso x.Day <= day))
            End If
            Return times
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten für die übergebenen Betriebseinrichtungen und Abteilungen sowie Zeitspanne
        ''' </summary>
        ''' <param name="businesses"></param>
        ''' <param name="departments"></param>
        ''' <param name="intervalStart"></param>
        ''' <param name="intervalEnd"></param>
        ''' <returns></returns>
        Public Function GetWorktimes(businesses As IEnumerable(Of Guid),
                                     departments As IEnumerable(Of Guid),
                                     intervalStart As Date,
                                     intervalEnd As Date,
                                     Optional getDeleted As Boolean = False) As IList(Of Worktime) _
                                     Implements IWorktimesRepository.GetWorktimes
            ' Any missing or empty business or department list returns an empty array. That result
            ' is fixed-size, unlike the List results of the other overloads.
            If businesses Is Nothing _
               OrElse businesses.Count = 0 _
               OrElse departments Is Nothing _
               OrElse departments.Count = 0 Then Return {}
            ' This overload opens its context itself and calls the context-taking overload, so the
            ' workplace subquery and the time query share one context.
            Using context = _contextFactory()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                ' Stays an unexecuted query. It becomes a subquery of the time predicate,
                ' selecting the workplaces whose business and department are both in the requested
                ' lists.
                Dim workplacesByAssignment =
                    context.FST_ArbeitsplätzeSet.
                        Where(Function(wp) businesses.Contains(wp.BetriebUID) _
                                           AndAlso departments.Contains(wp.AbteilungUID)).
                        Select(Function(wp) wp.ArbeitsplatzUID)
                ' A time qualifies through its workplace's assignment and a Buchungsdatum inside
                ' the inclusive interval. Breaks are excluded. Cancelled rows are included only
                ' when getDeleted is set.
                Dim query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)) =
                    Function(time) workplacesByAssignment.Contains(time.ArbeitsplatzUID.Value) _
                                   AndAlso (time.Buchungsdatum <= intervalEnd) _
                                   AndAlso (time.Buchungsdatum >= intervalStart) _
                                   AndAlso Not time.Pause _
                                   AndAlso (getDeleted OrElse Not time.Storno)
                ' False means the private overload adds the correction-request exclusion a second
                ' time, on top of the one composed here.
                Dim times = GetWorktimes(context, query.AndAlso(WorktimesFilterQuery.GetWorktimesExceptCorrectionRequestsQuery), False)
                Dim modifiedIds = New HashSet(Of Guid)(_changedTimes.Select(Function(x) x.Id))
                ' Stored copies of pending edits are removed, so the edited objects are judged
                ' only by the in-memory test below.
                times.RemoveAll(Function(x) modifiedIds.Contains(x.Id))

                ' The in-memory counterpart of the query. It uses the BusinessId and DepartmentId
                ' carried on the object, rather than looking them up through the workplace, and
                ' applies the same interval, break and getDeleted rules.
                Dim isMatchingTime = Function(time As Worktime) businesses.Contains(time.BusinessId) _
                                                                AndAlso departments.Contains(time.DepartmentId) _
                                                                AndAlso time.Day <= intervalEnd _
                                                                AndAlso time.Day >= intervalStart _
                                                                AndAlso Not time.IsBreak _
                                                                AndAlso (getDeleted OrElse Not time.IsDeleted)

                ' New times are appended before edited ones, which fixes the order of the returned
                ' list.
                times.AddRange(_newTimes.Where(isMatchingTime))

                times.AddRange(_changedTimes.Where(isMatchingTime))
                Return times
            End Using
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten für die übergebenen Beschäftigungen sowie Zeitspanne
        ''' </summary>
        ''' <param name="employmentIds"></param>
        ''' <param name="intervalStart"></param>
        ''' <param name="intervalEnd"></param>
        ''' <returns></returns>
        Public Function GetWorktimes(employmentIds As IEnumerable(Of Guid),
                                     intervalStart As Date,
                                     intervalEnd As Date) As IList(Of Worktime) Implements IWorktimesRepository.GetWorktimes
            ' Nothing, an empty list, or a start after the end returns an empty list. For example,
            ' a start one day after the end gives no results and no query.
            If employmentIds Is Nothing _
               OrElse employmentIds.Count = 0 _
               OrElse intervalStart > intervalEnd Then Return New List(Of Worktime)
            ' Matches non-cancelled, non-break rows of the listed employments whose Buchungsdatum
            ' lies in the inclusive interval.
            Dim query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)) =
                Function(x) employmentIds.Contains(x.BeschäftigungUID) _
                            AndAlso Not x.Storno _
                            AndAlso Not x.Pause _
                            AndAlso x.Buchungsdatum >= intervalStart _
                            AndAlso x.Buchungsdatum <= intervalEnd
            Dim times = GetWorktimes(query.AndAlso(WorktimesFilterQuery.GetWorktimesExceptCorrectionRequestsQuery))
            ' The same replace-with-pending step as the event overload: stored rows with a pending
            ' edit are dropped.
            If Me._changedTimes.Count > 0 Then
                Dim modifiedEvWorktimesIds As HashSet(Of Guid) = New HashSet(Of Guid)(Me._changedTimes.Select(Function(w) w.Id))
                times.RemoveAll(Function(x) modifiedEvWorktimesIds.Contains(x.Id)) 'replace with modified entity
            End If
            ' Pending times are appended only if they belong to a listed employment, fall inside
            ' the interval, and are neither deleted nor breaks.
            If _changedTimes.Count > 0 OrElse _newTimes.Count > 0 Then
                times.AddRange(_newTimes.Where(Function(x) employmentIds.Contains(x.EmploymentId) AndAlso Not x.IsDeleted AndAlso Not x.IsBreak AndAlso x.Day >= intervalStart AndAlso x.Day <= intervalEnd))
                times.AddRange(_changedTimes.Where(Function(x) employmentIds.Contains(x.EmploymentId) AndAlso Not x.IsDeleted AndAlso Not x.IsBreak AndAlso x.Day >= intervalStart AndAlso x.Day <= intervalEnd))
            End If
            Return times
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten anhand der übergebenen Filter
        ''' </summary>
        ''' <param name="filter"></param>
        ''' <returns></returns>
        Public Function GetWorktimes(filter As WorktimesFilter) As IList(Of Worktime) Implements IWorktimesRepository.GetWorktimes
            ' This overload does no merging: pending edits and new times are not reflected in its
            ' result. filter must not be Nothing, because GetWorktimesCommonQuery and the test
            ' below read its properties directly.
            Using context = _contextFactory().SetAsReadOnly
                context.Database.Connection.Open()
                ' All filter parts are combined into one predicate.
                ' GetWorktimesAssignmentsFilterQuery and GetWorktimesEmployeesQuery need this same
                ' context for their subqueries.
                Dim query = WorktimesRepository.WorktimesFilterQuery.GetWorktimesFilterQuery(context, filter)
                Dim workTimes = GetWorktimes(context, query, False).ToList
                ' When breaks are requested by work time, the common query has excluded breaks
                ' from the main result. They are fetched here as the children of the returned
                ' times and appended after them.
                If filter.GetBreaksByWorktimes Then
                    ' A deferred projection over the loaded list. Entity Framework turns it into a
                    ' constant list for the break query.
                    Dim parentIds = workTimes.Select(Function(w) w.Id).Distinct
                    ' This break query has no Storno test, so cancelled breaks of the returned
                    ' times are included. Correction-request types are still excluded.
                    Dim breaks = GetWorktimes(context, Function(s) parentIds.Contains(s.ParentUID) AndAlso s.Pause, False)
                    workTimes.AddRange(breaks)
                End If

                Return workTimes
            End Using
        End Function

        ''' <summary>
        ''' Abrufen der Zeiten anhand der übergebenen ID's
        ''' </summary>
        ''' <param name="timeIds"></param>
        ''' <param name="includeCorrections"></param>
        ''' <param name="showDeleted"></param>
        ''' <returns></returns>
        Public Function GetWorktimes(timeIds As IEnumerable(Of Guid),
                                     Optional includeCorrections As Boolean = False,
                                     Optional showDeleted As Boolean = False) As IList(Of Worktime) Implements IWorktimesRepository.GetWorktimes
            ' Looks up stored rows by id only, with no merging of pending objects. showDeleted
            ' lets cancelled rows through, and includeCorrections lets correction-request types
            ' through.
            Using context = _contextFactory().SetAsReadOnly
                context.Database.Connection.Open()
                Return GetWorktimes(context, Function(s) timeIds.Contains(s.ZeitUID) AndAlso (showDeleted OrElse Not s.Storno), includeCorrections).ToList
            End Using
        End Function

        ''' <summary>
        ''' Used by the getters that carry only a predicate. Each call gets its own read-only
        ''' context, and the result is fully materialized before the context is disposed.
        ''' </summary>
        Private Function GetWorktimes(query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)),
                                      Optional includeCorrections As Boolean = False) As List(Of Worktime)
            Using context = _contextFactory()
                context.SetAsReadOnly
                context.Database.Connection.Open()
                Return GetWorktimes(context, query, includeCorrections).ToList
            End Using
        End Function

        ''' <summary>
        ''' Collects the distinct ids first so that events, employments and shifts are each loaded
        ''' with a single query, whatever the number of times.
        ''' </summary>
        Private Shared Sub SetInformation(context As Entities, times As List(Of Worktime))
            If times.Count = 0 Then Return
            Dim employments = New HashSet(Of Guid)
            Dim events = New HashSet(Of Guid)
            Dim shifts = New HashSet(Of Guid)
            Dim timesWithEvents = New List(Of Worktime)
            Dim timesWithShifts = New List(Of Worktime)
            For Each time As Worktime In times
                employments.Add(time.EmploymentId)
                ' Every time starts at -1, so a time without a shift keeps -1 as its shift colour.
                ' SetShifts overwrites the value for the others.
                time.ShiftColor = -1
                ' A Guid.Empty event id counts as no event, so such times are neither looked up
                ' nor given an event name.
                If time.EventId.HasValue AndAlso time.EventId.Value <> Guid.Empty Then
                    events.Add(time.EventId.Value)
                    timesWithEvents.Add(time)
                End If
                ' Only times with a shift go to SetShifts, which indexes the shift dictionary with
                ' ShiftId.Value.
                If time.ShiftId.HasValue Then
                    shifts.Add(time.ShiftId.Value)
                    timesWithShifts.Add(time)
                End If
            Next
            SetEvents(context, events, timesWithEvents)
            ' All times are passed here because every time has an employment id.
            SetEmployments(context, employments, times)
            SetShifts(context, shifts, timesWithShifts)
        End Sub

        ''' <summary>
        ''' The stored times that match query, with their workplace, business, department, cost
        ''' centre, cost rate and activity, then their event, employment and shift; without
        ''' includeCorrections the correction requests are left out. Times without a workplace are
        ''' left out.
        ''' </summary>
        Private Function GetWorktimes(context As Entities,
                                      query As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)),
                                      includeCorrections As Boolean) As List(Of Worktime)
            ' The exclusion is added here unless the caller opts in, so public overloads that
            ' already composed it simply apply it twice.
            If Not includeCorrections Then query = query.AndAlso(WorktimesFilterQuery.GetWorktimesExceptCorrectionRequestsQuery)
            ' The inner joins drop any time without a workplace, and any whose workplace lacks a
            ' matching business or department. The activity and cost-centre joins are left joins,
            ' so missing ones yield empty ids and zero colour and sort values. WorkStart prefers
            ' GerundetVon and falls back to ErfasstVon, so an unrounded time with a stamped start
            ' still has a start. ToList runs everything in one query before SetInformation adds
            ' the rest.
            Dim times = (From x In context.ADR_ZeitenSet.Where(query)
                         Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID.Value Equals workplace.ArbeitsplatzUID
                         Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                         Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                         Group Join activity In context.FST_TätigkeitenSet On x.TätigkeitUID.Value Equals activity.TätigkeitUID Into activities = Group
                         From activity In activities.DefaultIfEmpty()
                         Group Join costcenter In context.FST_KostenstellenSet On workplace.KostenstelleUID Equals costcenter.KostenstelleUID Into costcenters = Group
                         From costcenter In costcenters.DefaultIfEmpty()
                         Select New Worktime With {
                             .Id = x.ZeitUID, .ParentId = x.ParentUID, .Day = x.Buchungsdatum, .Note = x.Notiz,
                             .ChangedAt = x.Geändert, .ChangedById = x.GeändertVonUID, .CreatedAt = x.Erstellt, .CreatedById = x.ErstelltVonUID,
                             .IsBreak = x.Pause, .IsDeleted = x.Storno, .BreakType = CType(x.PausenBerücksichtigung, EPausenberücksichtigung),
                             .WorktimeType = CType(x.Einsatztyp, ADREinsatztyp), .EmploymentState = CType(x.MitarbeiterAktion, ZeitenMitarbeiterAktion),
                             .State = CType(x.Status, ZeitenStatusEinsatz), .EmploymentId = x.BeschäftigungUID, .EventId = x.VeranstaltungUID,
                             .PlanId = x.PlanUID, .PlanStart = x.PlanVon, .PlanEnd = x.PlanBis, .PlanBreak = x.Planpause, .PlanHours = x.PlanStd,
                             .WorkStart = If(x.GerundetVon, x.ErfasstVon), .WorkEnd = x.GerundetBis, .Break = x.Pausendauer, .WorkedHours = x.GerundetStd,
                             .StampedStart = x.ErfasstVon, .StampedEnd = x.ErfasstBis, .StampedBreak = x.Stempelpause, .StampedHours = x.ErfasstStd,
                             .ShiftId = x.SchichtUID,
                             .ActivityId = If(activity Is Nothing, Guid.Empty, activity.TätigkeitUID), .ActivityName = activity.Bezeichnung,
                             .ActivityShortname = activity.Kürzel,
                             .BusinessId = business.BetriebUID, .BusinessName = business.Bezeichnung, .BusinessShortname = business.Kürzel,
                             .BusinessColor = business.Farbe, .BusinessSortId = business.SortId, .BusinessDayChange = business.Tageswechsel,
                             .BusinessDayChangeType = CType(business.TageswechselTyp, Tageswechseltypen),
                             .DepartmentId = department.AbteilungUID, .DepartmentName = department.Bezeichnung, .DepartmentShortname = department.Kürzel,
                             .DepartmentColor = department.Farbe, .DepartmentSortId = department.SortId,
                             .WorkplaceId = workplace.ArbeitsplatzUID, .WorkplaceName = workplace.Bezeichnung, .WorkplaceShortname = workplace.Kürzel,
                             .WorkplaceColor = workplace.Farbe, .WorkplaceSortId = workplace.SortId,
                             .CostcenterId = workplace.KostenstelleUID, .CostcenterName = costcenter.Bezeichnung,
                             .CostcenterColor = If(costcenter Is Nothing, 0, costcenter.Farbe), .CostcenterSortId = If(costcenter Is Nothing, 0, costcenter.SortId),
                             .CostsFactor = x.Kosten}).ToList()
            ' Enriches the just-loaded objects in the same context. The enrichment only fills
            ' properties and does not filter the list.
            SetInformation(context, times)
            Return times
        End Function

        ''' <summary>The employee's call name, search code and gender and the employment's category and stamp model.</summary>
        Private Shared Sub SetEmployments(context As Entities, employmentIds As IEnumerable(Of Guid), times As IEnumerable(Of Worktime))
            ' One query joins each employment to its employee, limited to the requested ids.
            ' ToDictionary throws if the join yields more than one row for the same employment.
            Dim employments = (From employment In context.ADR_BeschäftigungenSet
                               Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                               Where employmentIds.Contains(employment.BeschäftigungUID)
                               Select employment.BeschäftigungUID, employment.Mitarbeiterkategorie, employment.StempelmodellUID,
                                      employee.Rufname, employee.Suchcode, employee.SuchcodePräfix, employee.Geschlecht).
                              ToDictionary(Function(x) x.BeschäftigungUID)
            For Each time As Worktime In times
                ' Times of an employment without a stored row keep these fields unset.
                If employments.ContainsKey(time.EmploymentId) Then
                    Dim data = employments(time.EmploymentId)
                    time.EmploymentNickname = data.Rufname
                    time.EmployeeId = data.Suchcode
                    time.EmploymentPrefix = data.SuchcodePräfix
                    time.EmploymentGender = data.Geschlecht
                    time.EmploymentCategory = CType(data.Mitarbeiterkategorie, MitarbeiterKategorie)
                    time.EmploymentStampModelId = data.StempelmodellUID
                End If
            Next
        End Sub

        Private Shared Sub SetEvents(context As Entities, eventIds As IEnumerable(Of Guid), times As IEnumerable(Of Worktime))
            ' Returning on an empty set avoids a pointless query when no time has an event.
            If eventIds.Count = 0 Then Return

            ' Only id and name are selected, so the lookup loads just those two columns per event.
            Dim events = context.EventsSet.
                        Where(Function(ev) eventIds.Contains(ev.EventUID)).
                        Select(Function(ev) New With {ev.EventUID, ev.Bezeichnung}).
                        ToDictionary(Function(ev) ev.EventUID, Function(ev) ev.Bezeichnung)
            For Each time As Worktime In times
                ' The indexer throws KeyNotFoundException for any event id with no stored event,
                ' since only times with a non-empty EventId are passed in.
                time.EventName = events(time.EventId.Value)
            Next
        End Sub

        Private Shared Sub SetShifts(context As Entities, shiftIds As IEnumerable(Of Guid), times As IEnumerable(Of Worktime))
            ' Checking times is equivalent to checking shiftIds, because SetInformation fills both
            ' together.
            If times.Count = 0 Then Return
            Dim shifts = context.FST_SchichtenSet.
                Where(Function(shift) shiftIds.Contains(shift.SchichtUID)).
                Select(Function(shift) New With {shift.SchichtUID, shift.Farbe, shift.Kürzel}).
                ToDictionary(Function(shift) shift.SchichtUID, Function(shift) shift)
            For Each time As Worktime In times
                ' Every passed time has a ShiftId. A shift id missing from FST_SchichtenSet makes
                ' this indexer throw.
                Dim shiftInfo = shifts(time.ShiftId.Value)
                time.ShiftColor = shiftInfo.Farbe
                time.ShiftShortname = shiftInfo.Kürzel
            Next
        End Sub

        ''' <summary>
        ''' Builds an approved-correction time from the stored time being corrected and queues it as
        ''' new. It therefore appears in later merging getters and is inserted by SaveChanges.
        ''' </summary>
        Public Function CreateWorktimeFromCorrection(correction As CorrectionRequest,
                                                     correctionWorktimeId As Guid) As Worktime _
            Implements IWorktimesRepository.CreateWorktimeFromCorrection
            ' Without a correction there is nothing to build, and no query is made.
            If correction Is Nothing Then Return Nothing
            Dim result As New Worktime
            ' Uses the private predicate overload with includeCorrections True, so the source may
            ' itself be a correction-request type. There is no Storno test, so a cancelled source
            ' is also found.
            Dim previousTime = Me.GetWorktimes(Function(s) s.ZeitUID = correctionWorktimeId, True).FirstOrDefault
            result.CopyFrom(previousTime)

            ' A fresh id makes the copy a separate row. An empty ParentId means it is not treated
            ' as a child break by GetBreaks.
            result.Id = Guid.NewGuid
            result.ParentId = Guid.Empty
            ' From, Until and Break override the copied values only when set. For example, a
            ' correction with only Until keeps the copied WorkStart and Break.
            result.WorkStart = If(correction.From, result.WorkStart)
            result.WorkEnd = If(correction.Until, result.WorkEnd)
            result.Break = If(correction?.Break, result.Break)
            result.WorktimeType = ADREinsatztyp.Undefiniert
            result.State = ZeitenStatusEinsatz.Korrekturgenehmigt
            result.Note = "Aus Korrektur"
            ' Added to the set directly rather than through Add; since the Id is new, it cannot
            ' already be present.
            _newTimes.Add(result)
            Return result
        End Function
#End Region

        ''' <summary>
        ''' Discards every pending edit and addition. Getters then return stored data only, and
        ''' SaveChanges writes nothing.
        ''' </summary>
        Public Sub ClearChanges() Implements IWorktimesRepository.ClearChanges
            _changedTimes.Clear()
            _newTimes.Clear()
        End Sub

        ''' <summary>
        ''' Writes pending work into the given context but does not call the context's own
        ''' SaveChanges or clear the sets. The caller commits and then calls ClearChanges. Edits are
        ''' applied before inserts.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedTimes.Count > 0 Then
                SaveChangedTimes(context)
            End If
            If _newTimes.Count > 0 Then
                SaveNewTimes(context)
            End If
        End Sub

        Private Sub SaveChangedTimes(context As Entities)
            ' A deferred projection. Entity Framework turns it into a constant id list, so the
            ' matching rows load in one query.
            Dim changedTimeIds = _changedTimes.Select(Function(x) x.Id)
            Dim existingChangedTimes = context.ADR_ZeitenSet.
                Where(Function(x) changedTimeIds.Contains(x.ZeitUID)).
                ToDictionary(Function(x) x.ZeitUID, Function(x) x)
            Dim changedTime As ADR_Zeiten = Nothing
            For Each time As Worktime In _changedTimes
                ' Pending edits whose row no longer exists in the database are skipped without
                ' error.
                If existingChangedTimes.TryGetValue(time.Id, changedTime) Then
                    ' Computed before Status is overwritten below. Otherwise the comparison would
                    ' always be equal and the status user and date would never be updated.
                    Dim stateChanged = changedTime.Status <> time.State

                    ' Only the columns assigned here are written. Plan, stamped-time and cost
                    ' columns keep their stored values.
                    changedTime.Arbeitspause = time.WorktimeDependentBreak
                    changedTime.ArbeitsplatzUID = time.WorkplaceId
                    changedTime.BeschäftigungUID = time.EmploymentId
                    changedTime.Buchungsdatum = time.Day
                    changedTime.Geändert = time.ChangedAt
                    changedTime.GeändertVonUID = time.ChangedById
                    ' Geht and Offen are derived from whether an end exists, and Kommt is always
                    ' set. A time with no WorkEnd is therefore saved as open.
                    changedTime.Geht = time.WorkEnd.HasValue
                    changedTime.GerundetBis = time.WorkEnd
                    changedTime.GerundetStd = time.WorkedHours
                    changedTime.GerundetStempelpause = time.StampedBreak
                    changedTime.GerundetVon = time.WorkStart
                    changedTime.Kommt = True
                    changedTime.MitarbeiterAktion = time.EmploymentState
                    changedTime.Notiz = time.Note
                    changedTime.Offen = Not time.WorkEnd.HasValue
                    changedTime.ParentUID = time.ParentId
                    changedTime.Pause = time.IsBreak
                    changedTime.PausenBerücksichtigung = time.BreakType
                    changedTime.Pausendauer = time.Break
                    changedTime.Status = time.State
                    changedTime.Storno = time.IsDeleted
                    changedTime.TätigkeitUID = time.ActivityId
                    changedTime.VeranstaltungUID = time.EventId
                    changedTime.Einsatztyp = time.WorktimeType

                    ' The status author and date change only when the status itself changed, so
                    ' ordinary edits keep the earlier status stamp.
                    If stateChanged Then
                        changedTime.StatusBenutzerUID = time.ChangedById
                        changedTime.StatusDate = time.ChangedAt
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Each pending object becomes one tracked insert. The status author and date are taken
        ''' from the creator and creation time, and open/closed is derived from WorkEnd as in the
        ''' update.
        ''' </summary>
        Private Sub SaveNewTimes(context As Entities)
            context.ADR_ZeitenSet.AddRange(_newTimes.Select(Function(x) New ADR_Zeiten() With {
                .Arbeitspause = x.WorktimeDependentBreak,
                .ArbeitsplatzUID = x.WorkplaceId,
                .BeschäftigungUID = x.EmploymentId,
                .Buchungsdatum = x.Day,
                .Erstellt = x.CreatedAt,
                .ErstelltVonUID = x.CreatedById,
                .Geht = x.WorkEnd.HasValue,
                .GerundetBis = x.WorkEnd,
                .GerundetStd = x.WorkedHours,
                .GerundetVon = x.WorkStart,
                .Kommt = True,
                .Kosten = x.CostsFactor,
                .MitarbeiterAktion = x.EmploymentState,
                .Notiz = x.Note,
                .Offen = Not x.WorkEnd.HasValue,
                .ParentUID = x.ParentId,
                .PausenBerücksichtigung = x.BreakType,
                .Pausendauer = x.Break,
                .Pause = x.IsBreak,
                .PlanBis = x.PlanEnd,
                .Planpause = x.PlanBreak,
                .PlanStd = x.PlanHours,
                .PlanUID = x.PlanId,
                .PlanVon = x.PlanStart,
                .Status = x.State,
                .StatusBenutzerUID = x.CreatedById,
                .StatusDate = x.CreatedAt,
                .TätigkeitUID = x.ActivityId,
                .VeranstaltungUID = x.EventId,
                .ZeitUID = x.Id,
                .Einsatztyp = x.WorktimeType
            }))
        End Sub

        ''' <summary>
        ''' Builds the Entity Framework predicates used by the filter getter and the correction
        ''' exclusion. Every piece returns EmptyQuery when it does not apply, so the pieces can
        ''' always be chained with AndAlso.
        ''' </summary>
        Private Class WorktimesFilterQuery

            ''' <summary>
            ''' An always-true predicate. Chaining it with AndAlso leaves another predicate
            ''' unchanged, which is how an unused filter part drops out.
            ''' </summary>
            Public Shared EmptyQuery As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean)) = Function(s) True
            ''' <summary>
            ''' Einsatztyp values treated as correction requests. They are excluded everywhere
            ''' unless includeCorrections is set.
            ''' </summary>
            Public Shared CorrectionRequestWorktimeTypes() As ADREinsatztyp = {
                ADREinsatztyp.AdministrativeBuchung,
                ADREinsatztyp.UrlaubsAbgeltungBuchung
            }


            ''' <summary>
            ''' All parts are combined with AndAlso, so a row must pass every active part. The
            ''' correction exclusion is attached after the employee part, which has the same effect
            ''' as adding it at the end.
            ''' </summary>
            Public Shared Function GetWorktimesFilterQuery(context As Entities,
                                                           filter As WorktimesFilter) _
                                                        As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                Return GetWorktimesTimerangeFilterQuery(filter).
                AndAlso(GetWorktimesAssignmentsFilterQuery(context, filter)).
                AndAlso(GetWorktimesStampStatesFilterQuery(filter)).
                AndAlso(GetWorktimesEventFilterQuery(filter)).
                AndAlso(GetWorktimesCommonQuery(filter)).
                AndAlso(GetWorktimesEmployeesQuery(context, filter).
                            AndAlso(GetWorktimesExceptCorrectionRequestsQuery)).
                AndAlso(GetWorktimesEmploymentFilterQuery(filter))
            End Function

            ''' <summary>
            ''' Bounds are compared after truncating both sides to the day, so each bound covers its
            ''' whole day. A missing bound leaves that side open, for example a start only matches
            ''' everything from that day on.
            ''' </summary>
            Public Shared Function GetWorktimesTimerangeFilterQuery(filter As WorktimesFilter) _
                         As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                If filter Is Nothing Then Return EmptyQuery
                Dim hasStartDate = filter.StartDate.HasValue
                Dim hasEndDate = filter.EndDate.HasValue
                Dim startDate = If(filter?.StartDate?.Date, Date.MinValue)
                Dim endDate = If(filter?.EndDate?.Date, Date.MinValue)

                ' With no bound at all, no date condition is added, whatever the filter type.
                If Not hasStartDate AndAlso Not hasEndDate Then Return EmptyQuery

                Select Case filter.DateFilterTyp
                    Case DateFilterTyp.Erfassungsdatum
                        Return Function(s) _
                            (Not hasStartDate OrElse (DbFunctions.TruncateTime(s.Buchungsdatum).Value >= startDate)) _
                            AndAlso (Not hasEndDate OrElse (DbFunctions.TruncateTime(s.Buchungsdatum).Value <= endDate))
                    Case DateFilterTyp.Erfassungszeitraum
                        Return Function(s) _
                            (Not hasStartDate OrElse (DbFunctions.TruncateTime(s.ErfasstVon).Value >= startDate)) _
                            AndAlso (Not hasEndDate OrElse (DbFunctions.TruncateTime(s.ErfasstVon).Value <= endDate))
                    Case DateFilterTyp.Zeiterfassungszeitraum
                        ' Filters on the rounded start. When a bound is set, a row without
                        ' GerundetVon never matches.
                        Return Function(s) (Not hasStartDate OrElse (s.GerundetVon.HasValue _
                                                                    AndAlso DbFunctions.TruncateTime(s.GerundetVon).Value >= startDate)) _
                                           AndAlso (Not hasEndDate OrElse (s.GerundetVon.HasValue _
                                                                     AndAlso DbFunctions.TruncateTime(s.GerundetVon).Value <= endDate))
                    Case Else
                        Return EmptyQuery
                End Select
            End Function

            ''' <summary>
            ''' Nothing means no restriction on that side. A non-null but empty list matches
            ''' nothing, because Contains on an empty list is always false.
            ''' </summary>
            Public Shared Function GetWorktimesAssignmentsFilterQuery(context As Entities,
                                                                      filter As WorktimesFilter) _
                                                                   As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                If filter Is Nothing Then Return EmptyQuery
                Dim hasBusinessAssignment = filter.BusinessIds IsNot Nothing
                Dim hasDepartmentAssignment = filter.DepartmentIds IsNot Nothing
                If Not hasBusinessAssignment AndAlso Not hasDepartmentAssignment Then Return EmptyQuery
                Dim workplaces = context.FST_ArbeitsplätzeSet.
                    Select(Function(workplace) New With {workplace.ArbeitsplatzUID, workplace.BetriebUID, workplace.AbteilungUID})
                ' For each time, the workplace row is looked up as a correlated subquery, and its
                ' business and department are tested against the filter lists.
                Return Function(s) ((Not hasBusinessAssignment _
                                     OrElse filter.BusinessIds.Contains(workplaces.
                                                                            FirstOrDefault(Function(w) w.ArbeitsplatzUID = s.ArbeitsplatzUID.Value).
                                                                            BetriebUID)) _
                                    AndAlso (Not hasDepartmentAssignment _
                                             OrElse filter.DepartmentIds.Contains(workplaces.
                                                                                     FirstOrDefault(Function(w) w.ArbeitsplatzUID = s.ArbeitsplatzUID.Value).
                                                                                     AbteilungUID)))
            End Function

            Public Shared Function GetWorktimesStampStatesFilterQuery(filter As WorktimesFilter) _
                As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                ' As with assignments, only Nothing disables this part. An empty StampStates
                ' collection excludes every row.
                If filter Is Nothing Then Return EmptyQuery

                Dim hasStampStateFilter = filter.StampStates IsNot Nothing
                If Not hasStampStateFilter Then Return EmptyQuery
                ' Cast to Integer so that Contains compares against the integer Status column and
                ' can be translated to SQL.
                Dim stampStates = filter.StampStates.Cast(Of Integer)()
                Return Function(s) (Not hasStampStateFilter OrElse stampStates.Contains(s.Status))
            End Function

            Public Shared Function GetWorktimesEmployeesQuery(context As Entities,
                                                              filter As WorktimesFilter) _
                                                           As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                If filter Is Nothing Then Return EmptyQuery

                ' Unlike the assignment and stamp-state parts, an empty collection here counts as
                ' no filter.
                Dim hasCategoryFilter = filter.EmployeeCategories IsNot Nothing _
                                        AndAlso filter.EmployeeCategories.Count > 0
                Dim hasStateFilter = filter.EmployeeStates IsNot Nothing _
                                     AndAlso filter.EmployeeStates.Count > 0


                If Not hasCategoryFilter AndAlso Not hasStateFilter Then Return EmptyQuery
                Dim employments = context.ADR_BeschäftigungenSet.
                    Select(Function(employment) New With {employment.BeschäftigungUID, employment.Mitarbeiterkategorie, employment.Status})
                Dim categories = If(hasCategoryFilter, filter.EmployeeCategories.Cast(Of Integer).ToList, New List(Of Integer))
                Dim states = If(hasStateFilter, filter.EmployeeStates.Cast(Of Integer).ToList, New List(Of Integer))
                ' The time's employment is looked up by BeschäftigungUID in a correlated subquery,
                ' and its category and status are tested.
                Return Function(s) ((Not hasCategoryFilter _
                       OrElse categories.Contains(employments.FirstOrDefault(Function(b) b.BeschäftigungUID = s.BeschäftigungUID).
                                                              Mitarbeiterkategorie)) _
                      AndAlso (Not hasStateFilter _
                               OrElse states.Contains(employments.FirstOrDefault(Function(b) b.BeschäftigungUID = s.BeschäftigungUID).
                                                                  Status)))
            End Function

            Public Shared Function GetWorktimesCommonQuery(filter As WorktimesFilter) _
                                                        As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                ' Has no null check, so filter must be set. Cancelled rows pass only with
                ' GetDeleted. Break rows are kept in the main result only when breaks are wanted
                ' and not fetched by parent, and GetWorktimes(filter) then loads them separately.
                Return Function(s) ((If(filter.GetDeleted,
                                       True,
                                       s.Storno = False)) _
                             AndAlso ((If(filter.GetBreaks AndAlso Not filter.GetBreaksByWorktimes,
                                       True,
                                       s.Pause = False))))
            End Function

            Public Shared Function GetWorktimesEventFilterQuery(filter As WorktimesFilter) _
                                                        As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                If filter Is Nothing Then Return EmptyQuery
                Dim hasEventFilter = filter.EventId.HasValue
                If Not hasEventFilter Then Return EmptyQuery
                ' Reached only with an event id set. Rows without an event never match it.
                Return Function(s) (Not hasEventFilter _
                             OrElse (s.VeranstaltungUID.HasValue _
                                     AndAlso s.VeranstaltungUID.Value = filter.EventId.Value))
            End Function

            Public Shared Function GetWorktimesExceptCorrectionRequestsQuery() _
                As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                ' The types are cast to Integer so that Contains compares against the integer
                ' Einsatztyp column and translates to an IN test.
                Dim correctionTypes = CorrectionRequestWorktimeTypes.Cast(Of Integer).ToList
                Return Function(s) Not correctionTypes.Contains(s.Einsatztyp)
            End Function

            Public Shared Function GetWorktimesEmploymentFilterQuery(filter As WorktimesFilter) _
                                                                  As Expressions.Expression(Of Func(Of ADR_Zeiten, Boolean))
                If filter Is Nothing Then Return EmptyQuery
                Dim hasEmploymentFilter = filter.EmploymentId.HasValue
                If Not hasEmploymentFilter Then Return EmptyQuery
                ' Limits the rows to the single employment given in the filter. When none is
                ' given, the EmptyQuery above applies instead.
                Return Function(s) (Not hasEmploymentFilter OrElse s.BeschäftigungUID = filter.EmploymentId.Value)
            End Function

        End Class
#End Region
    End Class

End Namespace
