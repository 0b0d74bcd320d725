' Finds the employments that can take one plan, and attaches to each the hours already worked in
' the plan's week and month plus a per-weekday view of that week. SearchByPlan opens a context
' from the factory and hands it to SearchEmploymentFromPlan. That method loads the plan with its
' workplace, selects candidate employments, then fills their worked hours and their week-day
' information. Every query is materialized with ToList while the context is open, and later steps
' filter those in-memory lists per employment and per day. The private classes are row shapes for
' the intermediate lists.
Imports System.Linq.Expressions
Imports HumanResources = Lorvator.DataModels.HumanResources
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees.Search
Imports HumanResourcesEnums
Imports DateInterval = ExtensionMethods.DateInterval
Imports ExtensionMethods
Imports System.Data.Entity

Namespace Employees.Search
	Partial Public Class SearchEmploymentRepository
		Implements ISearchEmploymentRepository

		''' <summary>
		''' Called once per SearchByPlan to get a fresh context, which the Using block disposes; the
		''' class keeps no other state between searches.
		''' </summary>
		Private ReadOnly _contextFactory As Func(Of HumanResources.Entities)

		''' <summary>
		''' Accepted employment Status values, cast to Integer in GetEmploymentsFilterQuery so the
		''' query can compare them with the integer column. Both listed states pass, so only rows in
		''' other states are excluded.
		''' </summary>
		Private Shared ReadOnly _employmentStates As IEnumerable(Of Beschäftigungsstatus) =
		New Beschäftigungsstatus() _
		{
			Beschäftigungsstatus.Aktiv,  'Aktiv
			Beschäftigungsstatus.Inaktiv 'Inaktiv
		}


		''' <summary>
		''' Only plans in this state count toward the week's plan hours;
		''' FillEmploymentWeekDayInformations casts the list to Integer for the query.
		''' </summary>
		Private Shared ReadOnly _planStates As IEnumerable(Of PlanStatus) =
			New PlanStatus() _
			{
				PlanStatus.Genehmigt
			}

		''' <summary>
		''' Only absences in this state appear in the week view; cast to Integer the same way for
		''' the query.
		''' </summary>
		Private Shared ReadOnly _absenceStates As IEnumerable(Of FehlzeitenStatus) =
		New FehlzeitenStatus() _
		{
			FehlzeitenStatus.Genehmigt
		}

		Public Sub New(contextFactory As Func(Of HumanResources.Entities))
			' Rejecting a missing factory here means SearchByPlan never invokes a null delegate.
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			_contextFactory = contextFactory
		End Sub

		Public Function SearchByPlan(planId As Guid) As IList(Of EmploymentSearchByPlanResult) Implements ISearchEmploymentRepository.SearchByPlan
			' The context lives only for this call; every step below ends in ToList, so the
			' returned results hold no query bound to the disposed context.
			Using context = _contextFactory().SetAsReadOnly
				Return SearchEmploymentFromPlan(context, planId)
			End Using
		End Function

		Private Function GetPlanInfo(context As HumanResources.Entities, planId As Guid) As PlanInfo
			' Inner join: an unknown id and a plan whose workplace row is missing both yield no
			' row, and FirstOrDefault then returns Nothing. Names come through navigation
			' properties, which the query turns into joins, so one round trip fills the whole
			' PlanInfo.
			Return (From plan In context.PläneSet
					Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
					Where plan.PlanUID = planId
				   ).Select(Function(plan) New PlanInfo() With {.ActivityId = plan.plan.TätigkeitUID,
																.ActivityName = plan.plan.FST_Tätigkeiten.Bezeichnung,
																.BusinessId = plan.workplace.BetriebUID,
																.BusinessName = plan.workplace.FST_Betriebe.Bezeichnung,
																.DepartmentId = plan.workplace.AbteilungUID,
																.DepartmentName = plan.workplace.FST_Abteilungen.Bezeichnung,
																.Day = plan.plan.Buchungsdatum,
																.From = plan.plan.Von,
																.PlanId = plan.plan.PlanUID,
																.Until = plan.plan.Bis,
																.Hours = plan.plan.Stunden,
																.[Break] = plan.plan.Pause,
																.WorkplaceId = plan.plan.ArbeitsplatzUID,
																.WorkplaceName = plan.plan.FST_Arbeitsplätze.Bezeichnung}).FirstOrDefault

		End Function

		Private Function SearchEmploymentFromPlan(context As HumanResources.Entities, planId As Guid) As IList(Of EmploymentSearchByPlanResult)
			Dim plan = GetPlanInfo(context, planId)
			' An unknown plan gives an empty array, so callers get an empty list rather than
			' Nothing, and no employment queries run.
			If plan Is Nothing Then Return {}
			Dim employments = GetEmployments(context, plan)
			' Both fill steps need the list from GetEmployments and set different properties on
			' the same result objects.
			FillEmploymentRestHours(context, plan, employments)
			FillEmploymentWeekDayInformations(context, plan.Day, employments)
			Return employments
		End Function

		Private Function GetEmploymentsFilterQuery(day As Date) As Expression(Of Func(Of HumanResources.ADR_Beschäftigungen, Boolean))
			' Materialized as a List of Integer so the captured value becomes an IN list in SQL.
			Dim employmentStates = _employmentStates.Cast(Of Integer).ToList()

			' A row passes when not Storno, its Status is accepted, and day lies in its range.
			' ProbeVon takes precedence over Von, and ProbeBis over Bis; when both fields on a
			' side are null, that side is open. Example: ProbeVon Nothing, Von the 10th, day the
			' 5th of the same month: If() picks Von, 10th <= 5th fails, and the row is excluded.
			' Returned as an Expression so Where runs it in the database.
			Return Function(s) Not s.Storno _
				AndAlso employmentStates.Contains(s.Status) AndAlso
						 ((s.ProbeVon Is Nothing AndAlso s.Von Is Nothing) OrElse
						  If(s.ProbeVon, s.Von).Value <= day) AndAlso
						 ((s.ProbeBis Is Nothing AndAlso s.Bis Is Nothing) OrElse
						  If(s.ProbeBis, s.Bis).Value >= day)
		End Function
		''' <summary>
		''' The employments that may take the plan on its day: those of its business, by home business
		''' or by an applicability there.
		''' </summary>
		Private Function GetEmployments(context As HumanResources.Entities, plan As PlanInfo) As IList(Of EmploymentSearchByPlanResult)
			' Copied to a local so the query captures a plain Guid instead of the PlanInfo object.
			Dim businessId = plan.BusinessId
			' The first ToList runs the SQL; the following Select sets PlanInfo in memory, so the
			' query projection holds only database values. EmploymentImage is the first matching
			' photo, or Nothing when the employee has none. An employment with several
			' applicabilities for the business still appears once, because Any only tests whether
			' one exists.
			Return (From employment In context.ADR_BeschäftigungenSet.Where(GetEmploymentsFilterQuery(plan.Day))
			        Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
			        Where employment.StammbetriebUID = businessId OrElse
			              context.ADR_EinsetzbarkeitenSet.Any(Function(a) a.BeschäftigungUID = employment.BeschäftigungUID AndAlso a.BetriebUID = businessId)
			        Select New EmploymentSearchByPlanResult With {
			            .EmploymentId = employment.BeschäftigungUID,
			            .EmploymentName = employee.Rufname,
			            .EmploymentShortName = employee.Kürzel,
			            .EmploymentColor = employment.Farbe,
			            .EmploymentImage = context.ADR_FotosSet.Where(Function(f) f.MitarbeiterUID = employee.MitarbeiterUID).Select(Function(f) f.FotoKlein).FirstOrDefault(),
			            .DefaultBusinessId = employment.StammbetriebUID,
			            .DefaultDepartmentId = employment.StammabteilungUID,
			            .MaxWeekHours = employment.WochenstundenMax,
			            .MaxMonthHours = employment.MonatsstundenMax}).ToList().
			        Select(Function(x)
			                   ' Every candidate shares the same PlanInfo instance.
			                   x.PlanInfo = plan
			                   Return x
			               End Function).ToList()
		End Function

		''' <summary>
		''' The hours each employment worked in the plan's week and month (rounded hours less breaks,
		''' without cancelled, open and break entries).
		''' </summary>
		Private Sub FillEmploymentRestHours(context As HumanResources.Entities, plan As PlanInfo, employments As IEnumerable(Of EmploymentSearchByPlanResult))
			' Materialized so Contains becomes an IN list; an empty list yields no time rows, and
			' both sums stay 0.
			Dim employmentIds = employments.Select(Function(s) s.EmploymentId).ToList()
			Dim weekStart = Utils.GetFirstDayOfWeek(plan.Day), weekEnd = Utils.GetLastDayOfWeek(plan.Day)
			' The month runs from day 1 to the day before the next month's first, so its length
			' follows the calendar.
			Dim monthStart = New Date(plan.Day.Year, plan.Day.Month, 1), monthEnd = monthStart.AddMonths(1).AddDays(-1)
			' One query covers both periods: first is the earlier of the week and month starts,
			' last the later of the two ends. Example: for a plan on day 2 whose week runs from
			' day 29 of the prior month to day 4, first is that day 29 and last is the month's
			' final day.
			Dim first = If(weekStart < monthStart, weekStart, monthStart), last = If(weekEnd > monthEnd, weekEnd, monthEnd)
			' Each row counts GerundetStd minus Pausendauer, so 8.0 rounded hours with a 0.5 break
			' count as 7.5.
			Dim times = (From worktime In context.ADR_ZeitenSet.WithoutCorrections
			             Where employmentIds.Contains(worktime.BeschäftigungUID) AndAlso Not worktime.Storno AndAlso Not worktime.Pause AndAlso Not worktime.Offen AndAlso
			                   worktime.Buchungsdatum >= first AndAlso worktime.Buchungsdatum <= last
			             Select worktime.BeschäftigungUID, worktime.Buchungsdatum, Hours = worktime.GerundetStd - worktime.Pausendauer).ToList()
			For Each employment In employments
				Dim id = employment.EmploymentId
				' Sums run over the in-memory rows; an employment with no rows in range gets 0,
				' and days in both week and month count toward both totals.
				employment.WorkedWeekHours = times.Where(Function(t) t.BeschäftigungUID = id AndAlso t.Buchungsdatum >= weekStart AndAlso t.Buchungsdatum <= weekEnd).Sum(Function(t) t.Hours)
				employment.WorkedMonthHours = times.Where(Function(t) t.BeschäftigungUID = id AndAlso t.Buchungsdatum >= monthStart AndAlso t.Buchungsdatum <= monthEnd).Sum(Function(t) t.Hours)
			Next
		End Sub

		''' <summary>
		''' The active special days of the week assigned to the candidates' businesses and departments.
		''' </summary>
		Private Function GetWeekInformationSpecialDays(context As HumanResources.Entities, p As WeekFilterParameters) As IEnumerable(Of SpecialDayData)
			' Lists are materialized for SQL IN translation. A special day needs an assignment
			' whose business and department are each among the candidates' defaults, not
			' necessarily one candidate's own pair. Sorting by descending Priorität means a later
			' first-match lookup for a date gets the highest-priority day.
			Dim businessIds = p.BusinessIds.ToList(), departmentIds = p.DepartmentIds.ToList()
			Return (From day In context.FST_SondertageSet
			        Where day.Aktiv AndAlso Not day.Storno AndAlso day.Datum >= p.WeekStart AndAlso day.Datum <= p.WeekEnd AndAlso
			              context.FST_SondertageZuordnungenSet.Any(Function(a) a.SondertagUID = day.SondertagUID AndAlso businessIds.Contains(a.BetriebUID) AndAlso departmentIds.Contains(a.AbteilungUID))
			        Order By day.Priorität Descending
			        Select New SpecialDayData With {.SpecialDayId = day.SondertagUID, .Day = day.Datum, .Name = day.Bezeichnung, .Priority = day.Priorität, .Color = day.Farbe}).ToList()
		End Function

		''' <summary>
		''' Builds for each candidate one EmploymentWeekDayInformation per day of the plan's week
		''' and stores it in WeekDayInfos by weekday. Five week queries and GetApplicabilities each
		''' run once for all candidates; the loops then only filter those lists in memory.
		''' </summary>
		Private Sub FillEmploymentWeekDayInformations(context As HumanResources.Entities, day As Date, employments As IEnumerable(Of EmploymentSearchByPlanResult))
			' Holds the five week lists, each filled once below and reused for every employment
			' and day.
			Dim employmentWeekDayInformations = New With {.Worktimes = CType(Nothing, IEnumerable(Of WorktimeData)),
														  .Plans = CType(Nothing, IEnumerable(Of PlanData)),
														  .Absences = CType(Nothing, IEnumerable(Of AbsenceData)),
														  .SpecialDays = CType(Nothing, IEnumerable(Of SpecialDayData)),
														  .Wishes = CType(Nothing, IEnumerable(Of WishData))}
			Dim firstDayOfWeek = Utils.GetFirstDayOfWeek(day)
			Dim lastDayOfWeek = Utils.GetLastDayOfWeek(day)

			' A lazy Select over employments; each query enumerates it when it runs.
			Dim employmentIds = employments.Select(Function(s) s.EmploymentId)
			' BusinessIds and DepartmentIds are the candidates' default business and department,
			' read only by the special-day query.
			Dim employmentFilterParameters As New WeekFilterParameters() With
			{
				.AbsenceStates = _absenceStates.Cast(Of Integer).ToList(),
				.BusinessIds = employments.Select(Function(s) s.DefaultBusinessId),
				.DepartmentIds = employments.Select(Function(s) s.DefaultDepartmentId),
				.EmploymentIds = employmentIds,
				.PlanStates = _planStates.Cast(Of Integer).ToList(),
				.WeekEnd = lastDayOfWeek,
				.WeekStart = firstDayOfWeek
			}

			employmentWeekDayInformations.Worktimes = GetWeekInformationWorktimes(context, employmentFilterParameters)
			employmentWeekDayInformations.Plans = GetWeekInformationPlans(context, employmentFilterParameters)
			employmentWeekDayInformations.Absences = GetWeekInformationAbsences(context, employmentFilterParameters)
			employmentWeekDayInformations.SpecialDays = GetWeekInformationSpecialDays(context, employmentFilterParameters)
			employmentWeekDayInformations.Wishes = GetWeekInformationWishes(context, employmentFilterParameters)

			' Fetched once for all candidates, then split per employment inside the loop.
			Dim applicabilities = GetApplicabilities(context, employmentIds)

			For Each employment In employments
				' Local copy so the lambdas below capture this iteration's employment.
				Dim currentEmployment = employment
				Dim employmentApplicabilities = applicabilities.Where(Function(s) s.EmploymentId = currentEmployment.EmploymentId)

				' IterateDateInterval calls the Sub with each date d it yields between the week
				' bounds.
				DateExtensions.IterateDateInterval(firstDayOfWeek, lastDayOfWeek, Sub(d)
																					  Dim employmentWeekDayInformation As _
																						  New EmploymentWeekDayInformation() With
																						  {
																							  .EmploymentId = currentEmployment.EmploymentId,
																							  .Day = d
																						  }

																					  Dim workTimes = employmentWeekDayInformations.Worktimes.
																						  Where(
																							  Function(s) s.EmploymentId = currentEmployment.EmploymentId AndAlso
																										  s.Day = d)
																					  ' Worktime stays Nothing on days with no entries.
																					  ' Several entries add up: 4.0 and 3.5 rounded hours
																					  ' with a 0.5 break each give Hours 7.5 and Break
																					  ' 1.0. Unlike the rest-hour totals, Hours here is
																					  ' not reduced by Break.
																					  If workTimes.Count > 0 Then
																						  employmentWeekDayInformation.Worktime =
																							  New EmploymentWeekDayInformation.WorktimeInfo() With
																							  {
																								  .Hours = workTimes.Sum(Function(s) s.Hours),
																								  .Break = workTimes.Sum(Function(s) s.Break)
																							  }
																					  End If
																					  Dim plans = employmentWeekDayInformations.Plans.
																						  Where(
																							  Function(s) s.EmploymentId = currentEmployment.EmploymentId AndAlso
																										  s.Day = d)
																					  ' Same pattern for approved plans; the query already
																					  ' turned null hours and breaks into 0, so the sums
																					  ' never meet a missing value.
																					  If plans.Count > 0 Then
																						  employmentWeekDayInformation.Plan =
																							  New EmploymentWeekDayInformation.PlanInfo() With
																							  {
																								  .Hours = plans.Sum(Function(s) s.Hours),
																								  .[Break] = plans.Sum(Function(s) s.Break)
																							  }
																					  End If
																					  ' Matched on the absence's start day alone; if
																					  ' several start on d, the first in list order is
																					  ' used.
																					  Dim absence = employmentWeekDayInformations.Absences.
																						  FirstOrDefault(
																							  Function(s) s.EmploymentId = currentEmployment.EmploymentId AndAlso
																										  s.Day = d)
																					  If absence IsNot Nothing Then
																						  employmentWeekDayInformation.Absence =
																							  New EmploymentWeekDayInformation.AbsenceInfo() With
																							  {
																								  .Id = absence.AbsenceId,
																								  .Color = absence.Color,
																								  .ShortName = absence.Shortname
																							  }
																					  End If
																					  ' Special days are not tied to an employment, so
																					  ' every candidate sees the same entry for d, which
																					  ' is the highest-priority one because of the
																					  ' descending order.
																					  Dim specialDay = employmentWeekDayInformations.SpecialDays.
																						  FirstOrDefault(Function(s) s.Day = d)
																					  If specialDay IsNot Nothing Then
																						  employmentWeekDayInformation.SpecialDay =
																							  New EmploymentWeekDayInformation.SpecialDayInfo() With
																							  {
																								  .Id = specialDay.SpecialDayId,
																								  .Color = specialDay.Color,
																								  .Name = specialDay.Name,
																								  .Priority = specialDay.Priority
																							  }
																					  End If
																					  ' The first wish for this employment on d; Wish
																					  ' stays Nothing when there is none.
																					  Dim wish = employmentWeekDayInformations.Wishes.
																						  FirstOrDefault(
																							  Function(s) s.Day = d AndAlso
																										  s.EmploymentId = currentEmployment.EmploymentId)
																					  If wish IsNot Nothing Then
																						  employmentWeekDayInformation.Wish =
																							  New EmploymentWeekDayInformation.WishInfo() With
																							  {
																								  .Note = wish.Note,
																								  .TypeColor = wish.TypeColor,
																								  .TypeId = wish.TypeId,
																								  .TypeShortName = wish.TypeShortName
																							  }
																					  End If
																					  ' One entry per applicability of this employment,
																					  ' whatever its business. The time possibility is
																					  ' matched to d.DayOfWeek; if none matches, Possible
																					  ' falls back to False and From and Until to Nothing.
																					  employmentWeekDayInformation.Applicabilities =
																						  (From applicability In employmentApplicabilities
																						   Let timePossibility = applicability.TimePossibilities.FirstOrDefault(Function(s) s.Day = d.DayOfWeek)
																						   Select New EmploymentWeekDayInformation.ApplicabilityInfo() With
																								  {
																									  .ActivityId = applicability.ActivityId,
																									  .ApplicabilitiyId = applicability.ApplicabilitiyId,
																									  .BusinessId = applicability.BusinessId,
																									  .DepartmentId = applicability.DepartmentId,
																									  .From = timePossibility?.From,
																									  .Possible = If(timePossibility?.Possible, False),
																									  .Until = timePossibility?.Until,
																									  .WorkplaceId = applicability.WorkplaceId
																								  }).ToList
																					  ' Keyed by DayOfWeek, so each weekday of the week
																					  ' maps to one entry.
																					  currentEmployment.WeekDayInfos.Add(d.DayOfWeek,
																														 employmentWeekDayInformation)
																				  End Sub)
			Next
		End Sub

		''' <summary>
		''' Same exclusions as the rest-hour query, limited to the week; Hours keeps GerundetStd and
		''' Break keeps Pausendauer as separate values.
		''' </summary>
		Private Function GetWeekInformationWorktimes(context As HumanResources.Entities, p As WeekFilterParameters) As IEnumerable(Of WorktimeData)
			Return (From worktime In context.ADR_ZeitenSet.WithoutCorrections
					Where p.EmploymentIds.Contains(worktime.BeschäftigungUID) AndAlso Not worktime.Storno AndAlso Not worktime.Pause AndAlso Not worktime.Offen AndAlso
					 worktime.Buchungsdatum >= p.WeekStart AndAlso
					 worktime.Buchungsdatum <= p.WeekEnd).
				Select(Function(worktime) New WorktimeData With {.[Break] = worktime.Pausendauer,
																 .Day = worktime.Buchungsdatum,
																 .EmploymentId = worktime.BeschäftigungUID,
																 .Hours = worktime.GerundetStd,
																 .TimeId = worktime.ZeitUID}).ToList
		End Function

		Private Function GetWeekInformationPlans(context As HumanResources.Entities, p As WeekFilterParameters) As IEnumerable(Of PlanData)
			' Only plans whose state is in PlanStates, within the week. A null Stunden or Pause
			' becomes 0 inside the query, which lets the Double properties take the value.
			Return (From plan In context.PläneSet
					Where p.EmploymentIds.Contains(plan.BeschäftigungUID) AndAlso
					  p.PlanStates.Contains(plan.Planstatus) AndAlso
					  plan.Buchungsdatum >= p.WeekStart AndAlso
					  plan.Buchungsdatum <= p.WeekEnd).
				Select(Function(plan) New PlanData With {.[Break] = If(plan.Pause Is Nothing, 0, plan.Pause.Value),
														 .Day = plan.Buchungsdatum,
														 .EmploymentId = plan.BeschäftigungUID,
														 .Hours = If(plan.Stunden Is Nothing, 0, plan.Stunden.Value),
														 .PlanId = plan.PlanUID}).ToList
		End Function

		Private Function GetWeekInformationAbsences(context As HumanResources.Entities, p As WeekFilterParameters) As IEnumerable(Of AbsenceData)
			' Inner join with the reason table, so an absence without a matching reason row is
			' dropped. Only the start date is compared with the week, and only states in
			' AbsenceStates pass.
			Return (From absence In context.ADR_FehlzeitenSet
					Join reason In context.FST_FehlgründeSet On absence.FehlgrundUID Equals reason.FehlgrundUID
					Where p.EmploymentIds.Contains(absence.BeschäftigungUID) AndAlso
					absence.StartDatum >= p.WeekStart AndAlso
					  absence.StartDatum <= p.WeekEnd AndAlso
					  p.AbsenceStates.Contains(absence.Status)).
				Select(Function(fehlzeit) New AbsenceData With {
					  .AbsenceId = fehlzeit.absence.FehlzeitUID,
					  .Color = fehlzeit.reason.Farbe,
					  .Day = fehlzeit.absence.StartDatum,
					  .EmploymentId = fehlzeit.absence.BeschäftigungUID,
					  .Shortname = fehlzeit.reason.Kürzel
				  }).ToList
		End Function

		Private Function GetApplicabilities(context As HumanResources.Entities, employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Applicabilitiy)
			' Every applicability row of the given employments, with no date or state filter; the
			' projection builds all seven weekday possibilities in one query.
			Return (From einsetzbarkeit In context.ADR_EinsetzbarkeitenSet
					Where employmentIds.Contains(einsetzbarkeit.BeschäftigungUID)).
				Select(Function(einsetzbarkeit) New Applicabilitiy With {
					  .ApplicabilitiyId = einsetzbarkeit.EinsetzbarkeitUID,
					  .EmploymentId = einsetzbarkeit.BeschäftigungUID,
					  .BusinessId = einsetzbarkeit.BetriebUID, .DepartmentId = einsetzbarkeit.AbteilungUID, .WorkplaceId = einsetzbarkeit.ArbeitsplatzUID, .ActivityId = einsetzbarkeit.TätigkeitUID,
					  .MondayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Monday, .From = einsetzbarkeit.MoVon, .Possible = einsetzbarkeit.Mo, .Until = einsetzbarkeit.MoBis},
					  .TuesdayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Tuesday, .From = einsetzbarkeit.DiVon, .Possible = einsetzbarkeit.Di, .Until = einsetzbarkeit.DiBis},
					  .WednesdayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Wednesday, .From = einsetzbarkeit.MiVon, .Possible = einsetzbarkeit.Mi, .Until = einsetzbarkeit.MiBis},
					  .ThursdayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Thursday, .From = einsetzbarkeit.DoVon, .Possible = einsetzbarkeit.Do, .Until = einsetzbarkeit.DoBis},
					  .FridayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Friday, .From = einsetzbarkeit.FrVon, .Possible = einsetzbarkeit.Fr, .Until = einsetzbarkeit.FrBis},
					  .SaturdayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Saturday, .From = einsetzbarkeit.SaVon, .Possible = einsetzbarkeit.Sa, .Until = einsetzbarkeit.SaBis},
					  .SundayPossibility = New ApplicabilityTimePossibility() With {.Day = DayOfWeek.Sunday, .From = einsetzbarkeit.SoVon, .Possible = einsetzbarkeit.So, .Until = einsetzbarkeit.SoBis}
				  }).ToList
		End Function

		Private Function GetWeekInformationWishes(context As HumanResources.Entities, p As WeekFilterParameters) As IEnumerable(Of WishData)
			' The inner join with the wish type supplies color, short name and kind; a wish whose
			' type row is missing drops out.
			Return (From wish In context.ADR_WünscheSet
					Join type In context.FST_WunschbuchtypenSet On wish.WunschbuchtypUID Equals type.WunschbuchtypUID
					Where p.EmploymentIds.Contains(wish.BeschäftigungUID) AndAlso
					  wish.Datum >= p.WeekStart AndAlso
					  wish.Datum <= p.WeekEnd).
				Select(Function(w) New WishData With {
					  .Day = w.wish.Datum,
					  .EmploymentId = w.wish.BeschäftigungUID,
					  .Note = w.wish.Bemerkung,
					  .TypeColor = w.type.Farbe,
					  .TypeId = w.wish.WunschbuchtypUID,
					  .TypeKind = CType(w.type.Wunschart, WunschartEnum),
					  .TypeName = w.type.Bezeichnung,
					  .TypeShortName = w.type.Kürzel
				  }).ToList
		End Function
		''' <summary>
		''' Carries one search's week bounds, id sets and accepted state values into each week
		''' query.
		''' </summary>
		Private Class WeekFilterParameters
			''' <summary>
			''' First day of week
			''' </summary>
			''' <value>First day of week</value>
			''' <returns>First day of week</returns>
			Public Property WeekStart As Date
			''' <summary>
			''' Last day of week
			''' </summary>
			''' <value>Last day of week</value>
			''' <returns>Last day of week</returns>
			Public Property WeekEnd As Date
			''' <summary>
			''' Candidate employment ids, used for IN matching in the week queries.
			''' </summary>
			Public Property EmploymentIds As IEnumerable(Of Guid)
			''' <summary>
			''' Candidates' default businesses and departments; duplicates are harmless because
			''' these lists only feed Contains.
			''' </summary>
			Public Property BusinessIds As IEnumerable(Of Guid)
			Public Property DepartmentIds As IEnumerable(Of Guid)
			''' <summary>
			''' Integer values of the accepted states, to compare with the integer status columns.
			''' </summary>
			Public Property PlanStates As IEnumerable(Of Integer)
			Public Property AbsenceStates As IEnumerable(Of Integer)
		End Class

		''' <summary>
		''' One worktime row of the week: the rounded duration and the break duration, kept apart.
		''' </summary>
		Private Class WorktimeData
			Public Property TimeId As Guid
			Public Property EmploymentId As Guid
			Public Property Day As Date
			Public Property Hours As Double
			Public Property [Break] As Double
		End Class

		''' <summary>
		''' One approved plan of the week, with a missing hours or break value already set to 0.
		''' </summary>
		Private Class PlanData
			Public Property PlanId As Guid
			Public Property EmploymentId As Guid
			Public Property Day As Date
			Public Property Hours As Double
			Public Property [Break] As Double
		End Class

		''' <summary>
		''' One absence on its start day, with the short name and color of its reason.
		''' </summary>
		Private Class AbsenceData
			Public Property AbsenceId As Guid
			Public Property EmploymentId As Guid
			Public Property Day As Date
			Public Property Shortname As String
			Public Property Color As Integer
		End Class

		''' <summary>
		''' One special day in the week; Priority decides which entry wins for a date.
		''' </summary>
		Private Class SpecialDayData
#Region "Properties"
			Public Property SpecialDayId As Guid
			Public Property Day As Date
			Public Property Name As String
			Public Property Priority As Integer
			Public Property Color As Integer
			Public Property IsPublicHoliday As Boolean
#End Region
		End Class

		''' <summary>
		''' One applicability row with business, department, workplace and activity, and one time
		''' possibility per weekday.
		''' </summary>
		Private Class Applicabilitiy
			Public Property ApplicabilitiyId As Guid
			Public Property EmploymentId As Guid
			Public Property BusinessId As Guid
			Public Property DepartmentId As Guid
			Public Property WorkplaceId As Guid
			Public Property ActivityId As Guid
			Public Property MondayPossibility As ApplicabilityTimePossibility
			Public Property TuesdayPossibility As ApplicabilityTimePossibility
			Public Property WednesdayPossibility As ApplicabilityTimePossibility
			Public Property ThursdayPossibility As ApplicabilityTimePossibility
			Public Property FridayPossibility As ApplicabilityTimePossibility
			Public Property SaturdayPossibility As ApplicabilityTimePossibility
			Public Property SundayPossibility As ApplicabilityTimePossibility
			''' <summary>
			''' Always seven entries in Monday-to-Sunday order. Each entry carries its own Day, so
			''' lookups match by DayOfWeek rather than by position.
			''' </summary>
			Public ReadOnly Property TimePossibilities As IEnumerable(Of ApplicabilityTimePossibility)
				Get
					Return {MondayPossibility, TuesdayPossibility, WednesdayPossibility, ThursdayPossibility, FridayPossibility, SaturdayPossibility, SundayPossibility}
				End Get
			End Property
		End Class

		''' <summary>
		''' Whether work is possible on Day, with optional From and Until times that may each be
		''' Nothing.
		''' </summary>
		Private Class ApplicabilityTimePossibility
			Public Property Day As DayOfWeek
			Public Property Possible As Boolean
			Public Property From As TimeSpan?
			Public Property Until As TimeSpan?
		End Class

		''' <summary>
		''' One wish of the week, joined with its type's id, name, short name, color and kind.
		''' </summary>
		Private Class WishData
#Region "Properties"
			Public Property EmploymentId As Guid
			Public Property Day As Date
			Public Property Note As String

			Public Property TypeId As Guid
			Public Property TypeName As String
			Public Property TypeShortName As String
			Public Property TypeColor As Integer
			Public Property TypeKind As WunschartEnum
#End Region
		End Class
	End Class

End Namespace
