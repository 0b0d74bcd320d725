' Keeps a unit of work for shift plans: additions, edits and deletions are held in memory until
' SaveChanges copies them onto a caller-supplied Entity Framework context. Every public read
' queries the database through a fresh read-only context, drops rows whose ids are pending as
' changed or deleted, and then appends the pending changed and new plans that match the same
' condition. Reads therefore show the repository's unsaved state layered over the stored one.
' Lookup helpers fill a plan's display fields (activity, workplace hierarchy, event name) in
' batches, and ClearChanges resets the pending state.
Imports HumanResourcesEnums
Imports Models.Organizationen
Imports StringMethods
Imports System.Runtime.CompilerServices
Imports Models.Enums

Namespace Plans
Partial Public Class PlansRepository
    Implements Models.Plans.IPlansRepository

    ''' <summary>
    ''' Called once per read or lookup, and each context it returns is disposed at the end of that
    ''' call, so no context outlives a single operation.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
    ''' <summary>
    ''' Plans edited since the last ClearChanges. Reads use their in-memory values in place of the
    ''' stored rows with the same PlanId.
    ''' </summary>
    Private _changed As HashSet(Of Models.Plans.Plan) = New HashSet(Of Models.Plans.Plan)
    ''' <summary>
    ''' PlanId
    ''' </summary>
    Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
    ''' <summary>
    ''' Plans created since the last ClearChanges. They exist only here until SaveNewPlans inserts
    ''' them, so reads must append them by hand.
    ''' </summary>
    Private _new As HashSet(Of Models.Plans.Plan) = New HashSet(Of Models.Plans.Plan)


    ''' <summary>
    ''' A missing factory is rejected here, so later calls can invoke _contextFactory without
    ''' checking it.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub


    Public Sub Add(plan As Models.Plans.Plan) Implements Models.Plans.IPlansRepository.Add
        ' Null is ignored. Because _new is a HashSet, adding a plan the set already holds has no
        ' effect.
        If plan IsNot Nothing Then _new.Add(plan)
    End Sub

    Public Sub Delete(plan As Models.Plans.Plan) Implements Models.Plans.IPlansRepository.Delete
        ' A plan whose id is already in _deleted is skipped, so repeated deletes do nothing.
        If plan IsNot Nothing AndAlso _deleted.Contains(plan.PlanId) = False Then

            ' A plan that was only added locally is just forgotten, since it has no row to remove.
            ' Only stored plans get their id queued for SaveDeletedPlans.
            If _new.Contains(plan) Then
                _new.Remove(plan)
            Else
                _deleted.Add(plan.PlanId)
            End If

            ' Any pending edit is dropped so that SaveChangedPlans does not update a row that is
            ' being deleted, and reads stop returning the plan.
            _changed.Remove(plan)

        End If
    End Sub

    Public Sub MarkAsChanged(plan As Models.Plans.Plan) Implements Models.Plans.IPlansRepository.MarkAsChanged
        ' Plans in _new are not tracked as changed because SaveNewPlans inserts their current
        ' values anyway. This keeps each pending plan in at most one of the two sets.
        If plan IsNot Nothing AndAlso _new.Contains(plan) = False Then _changed.Add(plan)
    End Sub

    Public Function GetPlan(id As Guid) As Models.Plans.Plan Implements Models.Plans.IPlansRepository.GetPlan

        ' Local state comes first: a pending edit takes priority over the stored row, and only
        ' then are the new plans searched.
        Dim plan = _changed.FirstOrDefault(Function(x) x.PlanId = id)

        '#####################################
        '# Nicht als verändert vorhanden?
        '#####################################
        If plan Is Nothing Then
            plan = _new.FirstOrDefault(Function(x) x.PlanId = id)
        End If

        '#################################################
        '# Nicht als neu oder verändert vorhanden?
        '# => Muss in DB abgefragt werden
        '#################################################
        If plan Is Nothing AndAlso _deleted.Contains(id) = False Then
            ' The database is queried only when the id is neither pending locally nor marked
            ' deleted. A deleted plan therefore returns Nothing even though its row still exists
            ' until SaveChanges.
            plan = GetPlans(Function(x) x.PlanUID = id).FirstOrDefault
        End If

        Return plan

    End Function

    ''' <summary>
    ''' Returns the plans whose ids are in ids. Stored plans come first, followed by the matching
    ''' changed and new ones.
    ''' </summary>
    Public Function GetPlans(ids As IEnumerable(Of Guid)) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetPlans

        '##############################
        '# Bedingungen für die Abfrage
        '##############################
        If ids Is Nothing OrElse ids.Count = 0 Then Return New Models.Plans.Plan() {}

        ' The changed ids are excluded from the database query because the edited copies are
        ' appended below. The deleted ids are excluded so pending deletions stay hidden.
        Dim inQuery = _changed.Select(Function(x) x.PlanId).Union(_deleted)

        ' This calls the private expression overload, so the whole predicate, including the local
        ' id lists, is evaluated by the database query.
        Dim plans = GetPlans(Function(x) inQuery.Contains(x.PlanUID) = False AndAlso ids.Contains(x.PlanUID))

        Dim predicate = Function(x As Models.Plans.Plan) ids.Contains(x.PlanId)

        '##########################################################
        '# Veränderte und neue dazu packen, wenn Bedingung zutrifft
        '##########################################################
        If _changed.Count > 0 Then plans.AddRange(_changed.Where(predicate))
        ' New plans are appended without a check against _deleted. Their ids are expected not to
        ' exist in the database yet.
        If _new.Count > 0 Then plans.AddRange(_new.Where(predicate))

        Return plans

    End Function

    ''' <summary>
    ''' Returns all plans linked to one event, with no date limit. The database side filters on
    ''' VeranstaltungUID and the local side on EventId, which UpdatePlan and SaveNewPlans map onto
    ''' each other.
    ''' </summary>
    Public Function GetEventPlans(eventId As Guid) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetEventPlans
        Dim inQuery = _changed.Select(Function(x) x.PlanId).Union(_deleted)
        ' The null check comes before .Value so that plans without an event are filtered out
        ' instead of failing.
        Dim plans = GetPlans(Function(x) inQuery.Contains(x.PlanUID) = False AndAlso x.VeranstaltungUID IsNot Nothing AndAlso x.VeranstaltungUID.Value = eventId)

        Dim predicate = Function(x As Models.Plans.Plan) x.EventId IsNot Nothing AndAlso x.EventId.Value = eventId

        '##########################################################
        '# Veränderte und neue dazu packen, wenn Bedingung zutrifft
        '##########################################################
        If _changed.Count > 0 Then plans.AddRange(_changed.Where(predicate))
        If _new.Count > 0 Then plans.AddRange(_new.Where(predicate))

        Return plans
    End Function

    ''' <summary>
    ''' Returns the plans for the given employments whose day lies within intervalStart to
    ''' intervalEnd, with both ends inclusive, leaving out the ids in exclude. For example, with
    ''' start 1 March and end 31 March, a plan dated 31 March is included and one dated 1 April is
    ''' not.
    ''' </summary>
    Public Function GetPlans(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetPlans

        '#################################
        '# Ungültige Werte
        '#################################
        If employmentIds Is Nothing OrElse employmentIds.Count = 0 OrElse intervalStart > intervalEnd Then Return New List(Of Models.Plans.Plan)
        ' A missing exclude list becomes an empty array so the query and the predicate can call
        ' Contains without a null check.
        exclude = If(exclude, New Guid() {})

        '###############
        '# Select Query
        '###############
        '    SELECT	*
        '	FROM	Pläne
        '	WHERE	(
        '				BeschäftigungUID IN @EmploymentIds
        '				AND
        '				Buchungsdatum >= @IntervalStart
        '				AND
        '				Buchungsdatum <= @IntervalEnd
        '				AND
        '				PlanUID NOT IN @Except
        '			)

        Dim plans = GetPlans(Function(x) employmentIds.Contains(x.BeschäftigungUID) _
                                            AndAlso x.Buchungsdatum >= intervalStart _
                                            AndAlso x.Buchungsdatum <= intervalEnd _
                                            AndAlso exclude.Contains(x.PlanUID) = False)

        ' Unlike the id and single-event overloads, this one removes changed and deleted ids after
        ' the query has returned, instead of inside it.
        If _changed.Count > 0 OrElse _deleted.Count > 0 Then
            ' A HashSet is used so that RemoveAll does a constant-time lookup per returned plan,
            ' rather than walking the Union each time.
            Dim changedIds = New HashSet(Of Guid)(_changed.Select(Function(x) x.PlanId).Union(_deleted))
            plans.RemoveAll(Function(x) changedIds.Contains(x.PlanId))
        End If

        '##########################################################
        '# Veränderte und neue dazu packen, wenn Bedingung zutrifft
        '##########################################################
        If _changed.Count > 0 OrElse _new.Count > 0 Then

            ' This repeats the database filter against the model's property names (EmploymentId,
            ' Day, PlanId), so a pending plan appears only if its current in-memory values match.
            ' A plan edited out of the range therefore disappears even though its stored row still
            ' matches.
            Dim predicate = CType(Function(x As Models.Plans.Plan) employmentIds.Contains(x.EmploymentId) _
                                            AndAlso x.Day >= intervalStart _
                                            AndAlso x.Day <= intervalEnd _
                                            AndAlso exclude.Contains(x.PlanId) = False, Func(Of Models.Plans.Plan, Boolean))

            ' A changed plan removed above comes back here only if its edited values still match,
            ' so no plan is returned twice.
            plans.AddRange(_changed.Where(predicate))
            plans.AddRange(_new.Where(predicate))

        End If

        Return plans

    End Function

    ''' <summary>
    ''' Works on pending plans only and never touches the database. The union of changed and new
    ''' plans is filtered by event and by an inclusive day range.
    ''' </summary>
    Public Function GetLocalEventPlans(eventId As Guid, intervalStart As Date, intervalEnd As Date) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetLocalEventPlans
        Return New List(Of Models.Plans.Plan)(_changed.Union(_new)).Where(Function(s) s.EventId IsNot Nothing AndAlso s.EventId.Value = eventId _
                                             AndAlso s.Day >= intervalStart _
                                             AndAlso s.Day <= intervalEnd).ToList
    End Function

    Public Function GetLocalPlans(query As Expressions.Expression(Of Func(Of Models.Plans.Plan, Boolean))) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetLocalPlans
        ' AsQueryable lets the caller's expression tree run against the in-memory list of pending
        ' plans. It does not run against the database.
        Return New List(Of Models.Plans.Plan)(_changed.Union(_new)).AsQueryable.Where(query).ToList
    End Function

    ''' <summary>
    ''' Event and date-range version of GetEventPlans. It has the same structure as the employment
    ''' overload: query, remove pending ids, then append matching local plans.
    ''' </summary>
    Public Function GetEventPlans(eventId As Guid, intervalStart As Date, intervalEnd As Date, Optional except As IEnumerable(Of Guid) = Nothing) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetEventPlans
        '        SELECT	*
        '	FROM	Pläne
        '	WHERE	VeranstaltungUID = @EventId
        '			AND
        '			Buchungsdatum >= @IntervalStart
        '			AND
        '			Buchungsdatum <= @IntervalEnd
        '			AND
        '			PlanUID NOT IN @Except
        '			AND
        '			PlanUID NOT IN @Changed
        '			AND
        '			PlanUID NOT IN @New

        '##########################################################
        '# Ergebnis leer lassen bei unsinniger Eingabe
        '##########################################################
        If eventId = Guid.Empty OrElse intervalStart > intervalEnd Then Return New List(Of Models.Plans.Plan)

        ' A missing except list becomes an empty array so the later Contains calls are safe.
        except = If(except, New Guid() {})

        Dim plans = GetPlans(Function(x) x.VeranstaltungUID IsNot Nothing _
                             AndAlso x.VeranstaltungUID.Value = eventId _
                             AndAlso x.Buchungsdatum >= intervalStart _
                             AndAlso x.Buchungsdatum <= intervalEnd _
                             AndAlso except.Contains(x.PlanUID) = False)

        ' The local predicate mirrors the database filter on the model properties, including the
        ' null check on EventId before reading .Value.
        Dim predicate = CType(Function(x As Models.Plans.Plan) x.EventId IsNot Nothing _
       AndAlso x.EventId.Value = eventId _
       AndAlso x.Day >= intervalStart _
       AndAlso x.Day <= intervalEnd _
       AndAlso except.Contains(x.PlanId) = False, Func(Of Models.Plans.Plan, Boolean))

        '##########################################################
        '# Veränderte herausnehmen
        '##########################################################
        If _changed.Count > 0 OrElse _deleted.Count > 0 Then
            ' The same removal of changed and deleted ids as the employment overload: stored rows
            ' are dropped here and edited copies are re-added below if they still qualify.
            Dim changedIds = New HashSet(Of Guid)(_changed.Select(Function(x) x.PlanId).Union(_deleted))
            plans.RemoveAll(Function(x) changedIds.Contains(x.PlanId))
        End If

        '##########################################################
        '# Veränderte und neue dazu packen, wenn Bedingung zutrifft
        '##########################################################
        If _changed.Count > 0 OrElse _new.Count > 0 Then


            ' Changed plans are appended before new ones, so the result lists stored plans first,
            ' then edited plans, then new ones.
            plans.AddRange(_changed.Where(predicate))
            plans.AddRange(_new.Where(predicate))

        End If

        Return plans

    End Function

    ''' <summary>
    ''' Both ends of the range are day, so a row matches only when Buchungsdatum equals day exactly.
    ''' Any time-of-day part therefore has to match as well.
    ''' </summary>
    Public Function GetEventPlans(eventIds As IEnumerable(Of Guid), day As Date, except As IEnumerable(Of Guid)) As IList(Of Models.Plans.Plan) Implements Models.Plans.IPlansRepository.GetEventPlans
        'SELECT	*
        '	FROM	Pläne
        '	WHERE	VeranstaltungUID IN @EventIds
        '			AND
        '			Buchungsdatum >= @Day
        '			AND
        '			Buchungsdatum <= @Day
        '			AND
        '			PlanUID NOT IN @Except
        '			AND
        '			PlanUID NOT IN @Changed
        '			AND
        '			PlanUID NOT IN @New

        '##########################################################
        '# Ergebnis leer lassen bei unsinniger Eingabe
        '##########################################################
        If eventIds Is Nothing OrElse eventIds.Count = 0 Then Return New List(Of Models.Plans.Plan)

        eventIds = If(eventIds, New Guid() {})
        ' A missing except list becomes an empty array so the query and the predicate can call
        ' Contains safely.
        except = If(except, New Guid() {})

        ' eventIds is checked for a value before .Value is read, as in the other event queries.
        Dim plans = GetPlans(Function(x) x.VeranstaltungUID IsNot Nothing _
                                         AndAlso eventIds.Contains(x.VeranstaltungUID.Value) _
                                         AndAlso x.Buchungsdatum >= day _
                                         AndAlso x.Buchungsdatum <= day _
                                         AndAlso except.Contains(x.PlanUID) = False)

        ' This repeats the database condition on the model's EventId and Day, so pending plans are
        ' picked by their current values.
        Dim predicate = CType(Function(x As Models.Plans.Plan) x.EventId IsNot Nothing _
                                         AndAlso eventIds.Contains(x.EventId.Value) _
                                         AndAlso x.Day >= day _
                                         AndAlso x.Day <= day _
                                         AndAlso except.Contains(x.PlanId) = False, Func(Of Models.Plans.Plan, Boolean))

        '##########################################################
        '# Veränderte herausnehmen
        '##########################################################
        If _changed.Count > 0 OrElse _deleted.Count > 0 Then
            ' Stored rows whose ids are edited or deleted are removed so that the only versions
            ' returned are the current local ones.
            Dim changedIds = New HashSet(Of Guid)(_changed.Select(Function(x) x.PlanId).Union(_deleted))
            plans.RemoveAll(Function(x) changedIds.Contains(x.PlanId))
        End If

        '##########################################################
        '# Veränderte und neue dazu packen, wenn Bedingung zutrifft
        '##########################################################
        If _changed.Count > 0 OrElse _new.Count > 0 Then

            ' Matching changed plans are appended first, then new ones, so each pending plan
            ' appears once.
            plans.AddRange(_changed.Where(predicate))
            plans.AddRange(_new.Where(predicate))

        End If

        Return plans

    End Function

    ''' <summary>
    ''' Ruft Einsatzpläne aus der Datenbank ab.
    ''' </summary>
    Private Function GetPlans(query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Pläne, Boolean))) As List(Of Models.Plans.Plan)

        ' The list is assigned inside the Using block and returned after the context has been
        ' disposed, so GetDbPlans must fully materialise the results.
        Dim result As List(Of Models.Plans.Plan)

        ' Each call gets its own context, which is disposed before the method returns.
        Using context = _contextFactory()

            '###############################
            '# Datenbank für Lesezugriff öffnen
            '###############################
            context.SetAsReadOnly()
            ' Opening the connection explicitly keeps it open for the whole Using block, so every
            ' query GetDbPlans runs here reuses one connection.
            context.Database.Connection.Open()

            '##########################################
            '# Query in der DB werten
            '##########################################
            result = GetDbPlans(context, query)

        End Using

        Return result

    End Function


    ''' <summary>
    ''' Combined version of the read path in one context: the database query runs first and then the
    ''' pending changed and new plans that pass localQuery are appended. Nothing is removed here, so
    ''' the query itself must exclude pending ids to avoid duplicates.
    ''' </summary>
    Private Function GetPlans(query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Pläne, Boolean)), localQuery As Func(Of Models.Plans.Plan, Boolean)) As List(Of Models.Plans.Plan)

        ' Assigned inside the Using block and returned once the context is disposed.
        Dim result As List(Of Models.Plans.Plan)

        Using context = _contextFactory()

            '###############################
            '# Datenbank für Lesezugriff öffnen
            '###############################
            context.SetAsReadOnly()
            context.Database.Connection.Open()

            '##########################################
            '# Query in der DB werten
            '##########################################
            result = GetDbPlans(context, query)

            '##########################################
            '# Lokale (geänderte und neue) Einsatzpläne anfügen
            '##########################################
            result.AddRange(Me._changed.Where(localQuery))
            ' Pending plans are appended last, so stored results come first in the returned list.
            result.AddRange(Me._new.Where(localQuery))

        End Using

        Return result


    End Function

    ''' <summary>
    ''' Fills the display fields of a single plan (activity, organisation hierarchy, event and
    ''' employment details). The plan is wrapped in a one-item list so the same batch lookups used
    ''' for many plans can be reused.
    ''' </summary>
    Public Sub SetPlanLinkInformation(plan As Models.Plans.Plan) Implements Models.Plans.IPlansRepository.SetPlanLinkInformation

        ' Null is ignored so callers can pass a lookup result straight through.
        If plan Is Nothing Then Exit Sub

        ' This context is not set as read-only, unlike the read paths, although the method only
        ' reads from it.
        Using context = _contextFactory()

            '###############################
            '# Datenbank für Lesezugriff öffnen
            '###############################
            context.Database.Connection.Open()

            '###############################
            '# Abzurufende Informationen einholen und abrufen
            '###############################
            SetPlanInformation(context, New List(Of Models.Plans.Plan) From {plan})

            '###############################
            '# Beschäftigung
            '###############################
            SetEmploymentInfo(plan, context)

        End Using

    End Sub

    ''' <summary>
    ''' Läd alle während des Mappings benötigten Informationen.
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="plans"></param>
    Private Shared Sub SetPlanInformation(context As Lorvator.DataModels.HumanResources.Entities, plans As List(Of Models.Plans.Plan))

        '###############################
        '# Bedingung zum Abrufen
        '###############################
        If plans.Count = 0 Then Exit Sub


        '#################################
        '# Abzurufende Informationen einholen
        '#################################
        Dim links = GetLinkInformation(plans)

        '#################################
        '# Abrufen
        '#################################
        SetAlwaysAvailableData(context, plans, links)

        '###############################
        '# Veranstaltungen
        '###############################
        SetEvents(context, links)

    End Sub


    ''' <summary>
    ''' Collects the distinct activity, workplace and event ids of the plans so each lookup table
    ''' needs only one query. It also remembers which plans carry an event so only those receive an
    ''' event name.
    ''' </summary>
    Private Shared Function GetLinkInformation(plans As List(Of Models.Plans.Plan)) As Links

        Dim activities As New HashSet(Of Guid)
        Dim events As New HashSet(Of Guid)
        Dim plansWithEvents As New List(Of Models.Plans.Plan)
        Dim workplaces As New HashSet(Of Guid)

        ' HashSets remove duplicate ids, so many plans sharing one activity or workplace produce
        ' one key each.
        For i As Integer = 0 To plans.Count - 1

            Dim plan = plans(i)

            activities.Add(plan.ActivityId)
            workplaces.Add(plan.WorkplaceId)

            ' A null event id and Guid.Empty both mean "no event", and such plans are left out of
            ' the event lookup.
            If plan.EventId IsNot Nothing AndAlso plan.EventId.Value <> Guid.Empty Then
                events.Add(plan.EventId.Value)
                plansWithEvents.Add(plan)
            End If

        Next

        ' The id sets and the event plan list are handed on together in one Links object to the
        ' lookup methods.
        Return New Links With {.ActivityIds = activities, .EventIds = events, .PlansWithEvents = plansWithEvents, .WorkplaceIds = workplaces}

    End Function


    ''' <summary>
    ''' Looks up each plan's activity and workplace in dictionaries loaded once for the whole batch
    ''' and copies their display values onto the plan.
    ''' </summary>
    Private Shared Sub SetAlwaysAvailableData(context As Lorvator.DataModels.HumanResources.Entities, plans As List(Of Models.Plans.Plan), links As Links)

        ' GetWorkplaces returns, for each workplace id, the workplace together with its
        ' department, cost centre and business.
        Dim workplaces = GetWorkplaces(context, links)
        Dim activities = GetActivities(context, links)

        For Each plan In plans

            ' The dictionary indexer throws KeyNotFoundException if a plan's activity id has no
            ' matching record, so every plan needs an existing activity.
            Dim act = activities(plan.ActivityId)
            ' The same applies to the workplace: a workplace id missing from the lookup stops the
            ' whole batch with an exception.
            Dim info = workplaces(plan.WorkplaceId)

            plan.ActivityColor = act.Color
            plan.ActivityName = act.Name
            plan.ActivityShortname = act.Shortname
            plan.ActivitySortId = act.SortId

            ' Each plan keeps its own copy of the business values, including the day change time
            ' and type.
            plan.BusinessColor = info.Business.Color
            plan.BusinessDayChange = info.Business.DayChange
            plan.BusinessDayChangeType = info.Business.DayChangeType
            plan.BusinessId = info.Business.Id
            plan.BusinessName = info.Business.Name
            plan.BusinessShortname = info.Business.Shortname
            plan.BusinessSortId = info.Business.SortId

            plan.CostcenterColor = info.Costcenter.Color
            plan.CostcenterId = info.Costcenter.Id
            plan.CostcenterName = info.Costcenter.Name
            plan.CostcenterSortId = info.Costcenter.SortId

            plan.DepartmentColor = info.Department.Color
            plan.DepartmentId = info.Department.Id
            plan.DepartmentName = info.Department.Name
            plan.DepartmentShortname = info.Department.Shortname
            plan.DepartmentSortId = info.Department.SortId

            plan.WorkplaceColor = info.Workplace.Color
            plan.WorkplaceName = info.Workplace.Name
            plan.WorkplaceShortname = info.Workplace.Shortname
            plan.WorkplaceSortId = info.Workplace.SortId

        Next

    End Sub

    ''' <summary>
    ''' Loads only the activities referenced by the batch. The projection into OrganizationTypeData
    ''' runs in the query, and the results are keyed by activity id for the lookups in
    ''' SetAlwaysAvailableData.
    ''' </summary>
    Private Shared Function GetActivities(context As Lorvator.DataModels.HumanResources.Entities, links As Links) As Dictionary(Of Guid, OrganizationTypeData)

        Return context _
            .FST_TätigkeitenSet _
            .Where(Function(act) links.ActivityIds.Contains(act.TätigkeitUID)) _
            .Select(Function(act) New OrganizationTypeData With {
                        .Color = act.Farbe,
                        .Id = act.TätigkeitUID,
                        .Name = act.Bezeichnung,
                        .Shortname = act.Kürzel,
                        .SortId = act.SortId}) _
            .ToDictionary(Function(x) x.Id, Function(x) x)

    End Function

    ''' <summary>
    ''' Loads the names of the referenced events in one query and writes each name onto the plans
    ''' that carry that event.
    ''' </summary>
    Private Shared Sub SetEvents(context As Lorvator.DataModels.HumanResources.Entities, links As Links)

        ' When no plan has an event, the query is skipped.
        If links.EventIds.Count = 0 Then Exit Sub

        Dim events = context.EventsSet _
            .Where(Function(x) links.EventIds.Contains(x.EventUID)) _
            .Select(Function(x) New With {x.EventUID, x.Bezeichnung}) _
            .ToDictionary(Function(x) x.EventUID, Function(x) x.Bezeichnung)

        For Each plan In links.PlansWithEvents
            ' EventId.Value is safe here because GetLinkInformation adds only plans with a
            ' non-empty event. An event id with no stored record throws KeyNotFoundException.
            plan.EventName = events(plan.EventId.Value)
        Next

    End Sub


    ''' <summary>
    ''' Drops all pending state. SaveChanges does not do this itself, so the sets survive a save
    ''' until this method is called, and calling SaveChanges again would stage the same work a
    ''' second time.
    ''' </summary>
    Public Sub ClearChanges() Implements Models.Plans.IPlansRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _new.Clear()
    End Sub

    ''' <summary>
    ''' Only stages the pending work on the given context: edits first, then deletions, then
    ''' inserts. Nothing here commits, so the caller's save on that context writes the rows.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)

        ' Each step runs only when its set has entries, so no query is sent for an empty set.
        If _changed.Count > 0 Then SaveChangedPlans(context, _changed)
        If _deleted.Count > 0 Then SaveDeletedPlans(context, _deleted)
        If _new.Count > 0 Then SaveNewPlans(context, _new)

    End Sub

    ''' <summary>
    ''' Loads the stored rows for the edited plans and overwrites them in place, so the context's
    ''' change tracking picks up the differences. Edited plans with no stored row are skipped.
    ''' </summary>
    Private Shared Sub SaveChangedPlans(context As Lorvator.DataModels.HumanResources.Entities, changedPlans As IEnumerable(Of Models.Plans.Plan))

        ' This is a lazy projection of the plan ids, and Contains on it becomes part of the
        ' database query.
        Dim changedIds = changedPlans.Select(Function(x) x.PlanId)
        Dim dbPlans = context.PläneSet _
                        .Where(Function(x) changedIds.Contains(x.PlanUID)) _
                        .ToDictionary(Function(x) x.PlanUID, Function(x) x)

        Dim dbPlan As Lorvator.DataModels.HumanResources.Pläne = Nothing

        For Each plan In changedPlans
            If dbPlans.TryGetValue(plan.PlanId, dbPlan) Then
                ' UpdatePlan returns the same entity it was given, so this assignment does not
                ' replace the tracked object.
                dbPlan = UpdatePlan(dbPlan, plan)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies every persisted field from the model onto the entity, except PlanUID, which is the
    ''' key used to find the row.
    ''' </summary>
    Private Shared Function UpdatePlan(dbPlan As Lorvator.DataModels.HumanResources.Pläne, plan As Models.Plans.Plan) As Lorvator.DataModels.HumanResources.Pläne

        dbPlan.ArbeitsplatzUID = plan.WorkplaceId
        dbPlan.BeschäftigungUID = plan.EmploymentId
        dbPlan.Bis = plan.Until
        dbPlan.Buchungsdatum = plan.Day
        dbPlan.Einsatztyp = plan.Type
        dbPlan.Erstellt = plan.CreatedAt
        dbPlan.ErstelltVonUID = plan.CreatorId
        dbPlan.FreierEinsatzStatus = plan.UnmannedPlanState
        dbPlan.Geändert = plan.ChangedAt
        dbPlan.GeändertVonUID = plan.ChangedBy
        dbPlan.Grundlohn = plan.DefaultSalary
        dbPlan.HappeningUID = plan.HappeningId
        dbPlan.Kosten = plan.Costs
        dbPlan.KostenmodellUID = plan.CostsModelId
        dbPlan.Mitarbeiterstatus = plan.EmploymentState
        dbPlan.Mitarbeiterstatusnotiz = plan.EmploymentStateNote
        dbPlan.Notiz = plan.Note
        dbPlan.Pause = plan.Break
        dbPlan.Pause1Bis = plan.Break1Until
        dbPlan.Pause1Von = plan.Break1From
        dbPlan.Pause2Bis = plan.Break2Until
        dbPlan.Pause2Von = plan.Break2From
        dbPlan.Planstatus = plan.State
        dbPlan.Quelle = plan.Source
        dbPlan.QuellUID = plan.SourceId
        dbPlan.SchichtUID = plan.ShiftId
        dbPlan.Stunden = plan.Hours
        dbPlan.TagesabschnittUID = plan.DayPartId
        dbPlan.Tauschstatus = plan.SwitchState
        dbPlan.TätigkeitUID = plan.ActivityId
        dbPlan.VeranstaltungUID = plan.EventId
        dbPlan.Veröffentlicht = plan.PublishedAt
        dbPlan.VeröffentlichtVonUID = plan.PublishedBy
        dbPlan.Von = plan.From
        dbPlan.ZeittypUID = plan.TimeTypeId

        Return dbPlan

    End Function

    ''' <summary>
    ''' Rows have to be loaded before RemoveRange can mark them for deletion. Ids that no longer
    ''' exist in the database are simply not found and are ignored.
    ''' </summary>
    Private Shared Sub SaveDeletedPlans(context As Lorvator.DataModels.HumanResources.Entities, deletedIds As IEnumerable(Of Guid))

        ' ToList materialises the matching rows so RemoveRange receives tracked entities rather
        ' than a pending query.
        context.PläneSet.RemoveRange(context.PläneSet.Where(Function(x) deletedIds.Contains(x.PlanUID)).ToList)

    End Sub

    ''' <summary>
    ''' Builds one new entity per pending plan, with the same field mapping as UpdatePlan plus
    ''' PlanUID, so the stored key equals the plan's PlanId.
    ''' </summary>
    Private Shared Sub SaveNewPlans(context As Lorvator.DataModels.HumanResources.Entities, newPlans As IEnumerable(Of Models.Plans.Plan))

        Dim dbPlans = newPlans.Select(Function(plan) New Lorvator.DataModels.HumanResources.Pläne With {
                .ArbeitsplatzUID = plan.WorkplaceId,
                .BeschäftigungUID = plan.EmploymentId,
                .Bis = plan.Until,
                .Buchungsdatum = plan.Day,
                .Einsatztyp = plan.Type,
                .Erstellt = plan.CreatedAt,
                .ErstelltVonUID = plan.CreatorId,
                .FreierEinsatzStatus = plan.UnmannedPlanState,
                .Geändert = plan.ChangedAt,
                .GeändertVonUID = plan.ChangedBy,
                .Grundlohn = plan.DefaultSalary,
                .HappeningUID = plan.HappeningId,
                .Kosten = plan.Costs,
                .KostenmodellUID = plan.CostsModelId,
                .Mitarbeiterstatus = plan.EmploymentState,
                .Mitarbeiterstatusnotiz = plan.EmploymentStateNote,
                .Notiz = plan.Note,
                .Pause = plan.Break,
                .Pause1Bis = plan.Break1Until,
                .Pause1Von = plan.Break1From,
                .Pause2Bis = plan.Break2Until,
                .Pause2Von = plan.Break2From,
                .Planstatus = plan.State,
                .PlanUID = plan.PlanId,
                .Quelle = plan.Source,
                .QuellUID = plan.SourceId,
                .SchichtUID = plan.ShiftId,
                .Stunden = plan.Hours,
                .TagesabschnittUID = plan.DayPartId,
                .Tauschstatus = plan.SwitchState,
                .TätigkeitUID = plan.ActivityId,
                .VeranstaltungUID = plan.EventId,
                .Veröffentlicht = plan.PublishedAt,
                .VeröffentlichtVonUID = plan.PublishedBy,
                .Von = plan.From,
                .ZeittypUID = plan.TimeTypeId})

        ' The projection above is lazy and runs only when AddRange enumerates it, which creates
        ' the entities at this point.
        context.PläneSet.AddRange(dbPlans)

    End Sub

    ''' <summary>
    ''' Result of GetLinkInformation: the distinct ids to look up for one batch, plus the plans that
    ''' should receive an event name.
    ''' </summary>
    Private Class Links
        Public ActivityIds As IEnumerable(Of Guid)
        Public EventIds As IEnumerable(Of Guid)
        Public PlansWithEvents As IEnumerable(Of Models.Plans.Plan)
        Public WorkplaceIds As IEnumerable(Of Guid)
    End Class

    ''' <summary>
    ''' A workplace together with the department, cost centre and business above it, so one lookup
    ''' per plan fills all four groups of display fields.
    ''' </summary>
    Private Class WorkplaceData
        Public Property Business As BusinessData
        Public Property Costcenter As OrganizationTypeData
        Public Property Department As OrganizationTypeData
        Public Property Workplace As OrganizationTypeData
    End Class

    ''' <summary>
    ''' Like OrganizationTypeData, but with the business's day change time and its type, which are
    ''' copied onto each plan.
    ''' </summary>
    Private Class BusinessData
        Public Property Id As Guid
        Public Property Color As Integer
        Public Property DayChange As TimeSpan
        Public Property DayChangeType As Tageswechseltypen
        Public Property Name As String
        Public Property Shortname As String
        Public Property SortId As Integer
    End Class

    ''' <summary>
    ''' The shared shape for activities, cost centres, departments and workplaces. Shortname is
    ''' filled for some of them and read for activities, departments and workplaces.
    ''' </summary>
    Private Class OrganizationTypeData
        Public Property Id As Guid
        Public Property Color As Integer
        Public Property Name As String
        Public Property Shortname As String
        Public Property SortId As Integer

    End Class


End Class
End Namespace
