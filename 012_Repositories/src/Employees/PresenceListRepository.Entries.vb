Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports HumanResourcesEnums

Namespace Employees

    Partial Public Class PresenceListRepository

        ''' <summary>
        ''' The day's worktimes (without corrections and break rows) at workplaces of the businesses
        ''' and departments, each with its breaks, plan, employee and assignment.
        ''' </summary>
        Private Shared Function GetWorktimes(context As Entities, day As Date, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), getDeleted As Boolean) As List(Of PresenceListEntry)
            ' A workplace qualifies only when both its business and its department are in the
            ' given lists; businesses and departments must not be null, because GetWorkplaceIds
            ' calls ToList on them.
            Dim workplaceIds = GetWorkplaceIds(context, businesses, departments)
            ' A half-open window from midnight of day to the next midnight, so bookings at any
            ' time of that day match; for example, a day given as 14:30 covers 00:00 up to but not
            ' including the next 00:00.
            Dim dayStart = day.Date, dayEnd = day.Date.AddDays(1)
            ' Worktimes without a workplace are dropped, because a workplace ID is needed to test
            ' membership; cancelled rows are kept only when getDeleted is True.
            Dim times = context.ADR_ZeitenSet.WithoutCorrections().
                Where(Function(x) x.Buchungsdatum >= dayStart AndAlso x.Buchungsdatum < dayEnd AndAlso Not x.Pause AndAlso (getDeleted OrElse Not x.Storno) AndAlso
                                  x.ArbeitsplatzUID.HasValue AndAlso workplaceIds.Contains(x.ArbeitsplatzUID.Value)).ToList()
            ' IDs of the loaded worktimes, used to fetch the break rows that belong to them.
            Dim timeIds = times.Select(Function(x) x.ZeitUID).ToList()
            ' Breaks are break rows whose ParentUID is a loaded worktime, and cancelled breaks are
            ' skipped whatever getDeleted says. A lookup returns an empty sequence for a key it
            ' lacks, so worktimes with no breaks need no special case below.
            Dim breaks = context.ADR_ZeitenSet.Where(Function(x) x.Pause AndAlso Not x.Storno AndAlso timeIds.Contains(x.ParentUID)).
                Select(Function(x) New With {x.ParentUID, x.ErfasstVon, x.Offen}).ToList().ToLookup(Function(x) x.ParentUID)

            Dim entries As New List(Of PresenceListEntry)
            For Each time In times
                ' Each worktime becomes one entry, dated to day with its time of day removed.
                Dim entry = NewEntry(day)
                ' WorkStart first: the entry's break and rest states read it.
                entry.WorkStart = If(time.GerundetVon, time.ErfasstVon)
                entry.TimeUID = time.ZeitUID
                entry.ParentTimeUID = time.ParentUID
                entry.EmploymentUID = time.BeschäftigungUID
                entry.WorkplaceUID = time.ArbeitsplatzUID
                entry.ActivityUID = time.TätigkeitUID
                entry.HappeningUID = time.HappeningUID
                entry.PlanUID = time.PlanUID
                entry.PlanStart = time.PlanVon
                entry.PlanEnd = time.PlanBis
                entry.PlanHours = time.PlanStd
                entry.PlanBreak = time.Planpause
                ' Net plan hours; for example, 8 planned with a 0.5 break give 7.5.
                entry.PlanHoursNetto = time.PlanStd - time.Planpause
                entry.StampedStart = time.ErfasstVon
                entry.StampedEnd = time.ErfasstBis
                entry.StampedHours = time.ErfasstStd
                entry.StampedBreak = time.Stempelpause
                entry.StampedBreakRounded = time.GerundetStempelpause
                ' Uses ErfasstStd less the stamped break, not the GerundetStd that WorkHoursNetto
                ' uses below.
                entry.StampedHoursNetto = time.ErfasstStd - time.Stempelpause
                entry.HasStampedIn = time.Kommt
                entry.HasStampedOut = time.Geht
                ' True when any non-cancelled break of this worktime is still marked open.
                entry.HasOpenBreak = breaks(time.ZeitUID).Any(Function(b) b.Offen)
                ' The earliest ErfasstVon among the breaks; it is left unset when the worktime has
                ' no breaks.
                If breaks(time.ZeitUID).Any() Then entry.FirstBreakAt = breaks(time.ZeitUID).Min(Function(b) b.ErfasstVon)
                entry.Break = time.Pausendauer
                entry.WorkBreak = time.Arbeitspause
                entry.WorkHours = time.GerundetStd
                ' GerundetStd less the break duration, the same net figure the time summaries use.
                entry.WorkHoursNetto = time.GerundetStd - time.Pausendauer
                entry.WorkEnd = time.GerundetBis
                entry.Costs = time.Kosten
                ' Both casts take the stored integer unchanged as the enum value.
                entry.EmploymentState = CType(time.MitarbeiterAktion, ZeitenMitarbeiterAktion)
                entry.IsDeleted = time.Storno
                entry.Note = time.Notiz
                entry.State = CType(time.Status, ZeitenStatusEinsatz)
                entry.TerminalLoginUID = time.TerminalUIDKommt
                entry.TerminalLogoutUID = time.TerminalUIDGeht
                entries.Add(entry)
            Next
            ' Names are filled once for the whole list, so the lookups run in batches instead of
            ' once per entry.
            FillNames(context, entries)
            Return entries
        End Function

        ''' <summary>
        ''' The day's plans of employments at workplaces of the businesses and departments, but for
        ''' those already taken up by a worktime.
        ''' </summary>
        Private Shared Function GetPlans(context As Entities, day As Date, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), exclude As IEnumerable(Of Guid)) As List(Of PresenceListEntry)
            ' Same workplace rule as GetWorktimes; exclude must not be null, and any plan whose
            ' PlanUID is in it is skipped.
            Dim workplaceIds = GetWorkplaceIds(context, businesses, departments)
            Dim excluded = exclude.ToList()
            ' The same half-open day window as for worktimes.
            Dim dayStart = day.Date, dayEnd = day.Date.AddDays(1)
            ' Plans with an empty employment ID are left out, so every entry has an employment to
            ' look up names for.
            Dim plans = context.PläneSet.Where(Function(x) x.Buchungsdatum >= dayStart AndAlso x.Buchungsdatum < dayEnd AndAlso x.BeschäftigungUID <> Guid.Empty AndAlso
                                                           workplaceIds.Contains(x.ArbeitsplatzUID) AndAlso Not excluded.Contains(x.PlanUID)).ToList()
            Dim entries = plans.Select(Function(plan)
                                           Dim entry = NewEntry(day)
                                           entry.EmploymentUID = plan.BeschäftigungUID
                                           entry.WorkplaceUID = plan.ArbeitsplatzUID
                                           entry.ActivityUID = plan.TätigkeitUID
                                           entry.HappeningUID = plan.HappeningUID
                                           entry.PlanUID = plan.PlanUID
                                           entry.PlanStart = plan.Von
                                           entry.PlanEnd = plan.Bis
                                           ' Missing plan hours, break and costs count as 0, so
                                           ' net hours are always defined; for example, 8 hours
                                           ' with no break give 8.
                                           entry.PlanHours = If(plan.Stunden, 0)
                                           entry.PlanBreak = If(plan.Pause, 0)
                                           entry.PlanHoursNetto = entry.PlanHours - entry.PlanBreak
                                           entry.PlanCosts = If(plan.Kosten, 0)
                                           entry.PlanNote = plan.Notiz
                                           Return entry
                                       End Function).ToList()
            ' Plan entries have no terminal IDs set, so FillNames fills only their employee,
            ' company, workplace, activity and happening fields.
            FillNames(context, entries)
            Return entries
        End Function

        Private Shared Function NewEntry(day As Date) As PresenceListEntry
            ' Day is stored as a date only, without a time of day.
            Return New PresenceListEntry With {.Day = day.Date}
        End Function

        Private Shared Function GetWorkplaceIds(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As List(Of Guid)
            Dim businessIds = businesses.ToList(), departmentIds = departments.ToList()
            ' An empty businesses or departments list matches no workplace, so the callers then
            ' return no entries.
            Return context.FST_ArbeitsplätzeSet.Where(Function(w) businessIds.Contains(w.BetriebUID) AndAlso departmentIds.Contains(w.AbteilungUID)).Select(Function(w) w.ArbeitsplatzUID).ToList()
        End Function

        ''' <summary>
        ''' Copies the employee, company, business, department, cost center, workplace, activity,
        ''' happening and terminal names onto the entries.
        ''' </summary>
        Private Shared Sub FillNames(context As Entities, entries As List(Of PresenceListEntry))
            ' Each distinct employment is looked up once.
            Dim employmentIds = entries.Select(Function(e) e.EmploymentUID).Distinct().ToList()
            ' The employee join is an inner join, so an employment with no employee row gets no
            ' dictionary entry and its entries keep empty names. The company join is a left join,
            ' giving null names and Guid.Empty as the organisation when no company is found.
            ' ToDictionary requires each employment to appear only once in the joined rows.
            Dim employments = (From employment In context.ADR_BeschäftigungenSet
                               Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                               Group Join company In context.FST_FirmenSet On employment.FirmaUID Equals company.FirmaUID Into companies = Group
                               From company In companies.DefaultIfEmpty()
                               Where employmentIds.Contains(employment.BeschäftigungUID)
                               Select employment.BeschäftigungUID, employee.MitarbeiterUID, employee.Name, employee.Vorname, employee.Rufname, employee.Suchcode, employee.GebDat,
                                      employment.FirmaUID, CompanyName = company.Bezeichnung, CompanyShortname = company.Kürzel, OrganisationUID = If(company Is Nothing, Guid.Empty, company.OrganisationUID)).
                               ToList().ToDictionary(Function(x) x.BeschäftigungUID)
            ' Only entries that have a workplace contribute IDs.
            Dim workplaceIds = entries.Where(Function(e) e.WorkplaceUID.HasValue).Select(Function(e) e.WorkplaceUID.Value).Distinct().ToList()
            ' Business and department are inner joins, so a workplace missing either is absent
            ' from the dictionary and its entries get no workplace names; the cost center is
            ' optional.
            Dim workplaces = (From w In context.FST_ArbeitsplätzeSet
                              Join b In context.FST_BetriebeSet On w.BetriebUID Equals b.BetriebUID
                              Join d In context.FST_AbteilungenSet On w.AbteilungUID Equals d.AbteilungUID
                              Group Join c In context.FST_KostenstellenSet On w.KostenstelleUID Equals c.KostenstelleUID Into costcenters = Group
                              From c In costcenters.DefaultIfEmpty()
                              Where workplaceIds.Contains(w.ArbeitsplatzUID)
                              Select w, b, d, c).ToList().ToDictionary(Function(x) x.w.ArbeitsplatzUID)
            ' Activities, happenings and terminals are loaded in full, not narrowed to the
            ' entries, and are keyed by their IDs.
            Dim activities = context.FST_TätigkeitenSet.ToList().ToDictionary(Function(a) a.TätigkeitUID)
            Dim happenings = context.FST_HappeningsSet.ToList().ToDictionary(Function(h) h.HappeningUID)
            Dim terminals = context.FST_TerminalsSet.ToList().ToDictionary(Function(t) t.TerminalUID)

            For Each entry In entries
                ' Each lookup below checks the key first, so an ID with no matching row leaves the
                ' entry's fields as they were.
                If employments.ContainsKey(entry.EmploymentUID) Then
                    Dim employment = employments(entry.EmploymentUID)
                    entry.EmployeeUID = employment.MitarbeiterUID
                    ' Name followed by Vorname, separated by a comma and a space.
                    entry.EmploymentName = $"{employment.Name}, {employment.Vorname}"
                    entry.Nickname = employment.Rufname
                    entry.EmployeeId = employment.Suchcode
                    entry.Birthday = employment.GebDat
                    entry.CompanyUID = employment.FirmaUID
                    entry.CompanyName = employment.CompanyName
                    entry.CompanyShortname = employment.CompanyShortname
                    entry.OrganisationUID = employment.OrganisationUID
                End If
                If entry.WorkplaceUID.HasValue AndAlso workplaces.ContainsKey(entry.WorkplaceUID.Value) Then
                    Dim info = workplaces(entry.WorkplaceUID.Value)
                    ' Several assignments per line, separated by colons; each group copies the
                    ' colour, name, short name and sort ID.
                    entry.WorkplaceColor = info.w.Farbe : entry.WorkplaceName = info.w.Bezeichnung : entry.WorkplaceShortname = info.w.Kürzel : entry.WorkplaceSortId = info.w.SortId
                    entry.BusinessUID = info.b.BetriebUID : entry.BusinessColor = info.b.Farbe : entry.BusinessName = info.b.Bezeichnung : entry.BusinessShortname = info.b.Kürzel : entry.BusinessSortId = info.b.SortId
                    entry.DepartmentUID = info.d.AbteilungUID : entry.DepartmentColor = info.d.Farbe : entry.DepartmentName = info.d.Bezeichnung : entry.DepartmentShortname = info.d.Kürzel : entry.DepartmentSortId = info.d.SortId
                    ' c is Nothing when the workplace has no cost center row, because of the left
                    ' join above.
                    If info.c IsNot Nothing Then
                        entry.CostcenterUID = info.c.KostenstelleUID : entry.CostcenterColor = info.c.Farbe : entry.CostcenterName = info.c.Bezeichnung : entry.CostcenterShortname = info.c.Kürzel : entry.CostcenterSortId = info.c.SortId
                    End If
                End If
                If entry.ActivityUID.HasValue AndAlso activities.ContainsKey(entry.ActivityUID.Value) Then
                    Dim activity = activities(entry.ActivityUID.Value)
                    entry.ActivityColor = activity.Farbe : entry.ActivityName = activity.Bezeichnung : entry.ActivityShortname = activity.Kürzel : entry.ActivitySortId = activity.SortId
                End If
                If entry.HappeningUID.HasValue AndAlso happenings.ContainsKey(entry.HappeningUID.Value) Then
                    entry.HappeningName = happenings(entry.HappeningUID.Value).Bezeichnung
                    entry.HappeningShortname = happenings(entry.HappeningUID.Value).Kürzel
                End If
                ' Login and logout terminals are resolved separately from their own IDs, so they
                ' can differ.
                If entry.TerminalLoginUID.HasValue AndAlso terminals.ContainsKey(entry.TerminalLoginUID.Value) Then
                    entry.TerminalLoginName = terminals(entry.TerminalLoginUID.Value).TerminalName
                    entry.TerminalLoginId = terminals(entry.TerminalLoginUID.Value).TerminalNr
                End If
                If entry.TerminalLogoutUID.HasValue AndAlso terminals.ContainsKey(entry.TerminalLogoutUID.Value) Then
                    entry.TerminalLogoutName = terminals(entry.TerminalLogoutUID.Value).TerminalName
                    entry.TerminalLogoutId = terminals(entry.TerminalLogoutUID.Value).TerminalNr
                End If
            Next
        End Sub

    End Class

End Namespace
