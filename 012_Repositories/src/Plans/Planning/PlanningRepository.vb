' Loads, for a planning view, the employments picked by a filter and the per-day plan entries of
' given employments over a date range. GetEmployments collects employment IDs through FilterQuery,
' keeps Aktiv and Probezeit rows, projects them with their home business and department, then adds
' their applicabilities. GetPlanEntries reads plans from the local store and from the database,
' lets a local plan take the place of a database plan with the same PlanId, and attaches absences
' to the matching day entries. Each public call opens its own read-only context and materialises
' its results before disposing it.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Plans
Imports Models.Plans.Planning
Imports Repositories.Employees

Namespace Plans.Planning
  Partial Public Class PlanningRepository
    Implements IPlanningRepository
    ''' <summary>
    ''' Invoked once per public call to get a fresh context; the constructor rejects Nothing.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Not checked for Nothing, yet GetPlanEntries calls it directly, so it must be set before that
    ''' method is used.
    ''' </summary>
    Private _localStorage As IPlansLocalStorage

    Sub New(ByVal contextFactory As Func(Of Entities), ByVal localStorage As Models.Plans.IPlansLocalStorage)
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory
      _localStorage = localStorage
    End Sub

    Public Function GetEmployments(
      filter As PlansFilterParameters
    ) As IList(Of Employment) Implements IPlanningRepository.GetEmployments
      ' A missing filter yields an empty array without touching the database.
      If filter Is Nothing Then Return New Employment() {}

      Using context = _contextFactory?.Invoke().SetAsReadOnly()
        ' Opening the connection explicitly keeps it open across the several queries that follow,
        ' instead of Entity Framework opening and closing it for each one.
        context.Database.Connection.Open()
        ' ToList materialises the rows while the context is still alive.
        Return GetEmployments(context, filter).ToList()
      End Using
    End Function

    Public Function GetPlanEntries(
      employmentIds As IEnumerable(Of Guid),
      intervalStart As Date,
      intervalEnd As Date
    ) As IList(Of DayPlanEntry) Implements IPlanningRepository.GetPlanEntries
      ' Without IDs the result is empty and no query runs.
      If employmentIds Is Nothing Then Return New DayPlanEntry() {}

      Using context = _contextFactory?.Invoke().SetAsReadOnly()
        context.Database.Connection.Open()

        Dim plansQuery = FilterQuery.GetPlansQuery(employmentIds, intervalStart, intervalEnd)
        ' Local plans for the same employments and inclusive day range.
        Dim localPlans = _localStorage.GetLocalPlans(plansQuery)

        Dim localPlandIds = localPlans.Select(Function(s) s.PlanId)
        ' Database plans whose PlanId already occurs among the local plans are excluded, so for a
        ' given PlanId the local version is the one returned.
        Dim freePlansQuery = ExpressionExtensions.AndAlso(Of Func(Of Models.Plans.Plan, Boolean))(Function(s) Not localPlandIds.Contains(s.PlanId), plansQuery)

        Dim plans = PlansRepository.GetDbPlans(context, freePlansQuery).Union(localPlans)

        ' Each plan becomes one entry keyed by its Day and EmploymentId; two plans on the same day
        ' give two entries.
        Dim dayPlanEntries = plans.Select(Function(plan) New DayPlanEntry() With {
                                 .Day = plan.Day,
                                 .EmploymentId = plan.EmploymentId,
                                 .Plan = plan
                                 }).ToList()
        ' Only absences whose status is FehlzeitenStatus.InBearbeitung are read.
        Dim absences = AbsencesRepository.GetAbsences(
          context, employmentIds, intervalStart, intervalEnd, New FehlzeitenStatus() {FehlzeitenStatus.InBearbeitung}, Nothing)

        ' Records AbsenceUIDs already placed, so an absence returned for several days is placed
        ' once, on whichever of its days comes first in the returned order, for example day 3 but
        ' not day 4.
        Dim addedAbsencesIds As New List(Of Guid)

        For Each absence In absences
          ' Takes the first entry for that employment and day; if several plans share the day only
          ' the first receives the absence, and an entry created for an earlier absence can be
          ' matched too, in which case its Absence is replaced.
          Dim planEntry = dayPlanEntries.FirstOrDefault(Function(s) s.EmploymentId = absence.EmploymentUID AndAlso s.Day = absence.Day)
          If Not addedAbsencesIds.Contains(absence.AbsenceUID) Then
            If planEntry IsNot Nothing Then
              planEntry.Absence = absence
              addedAbsencesIds.Add(absence.AbsenceUID)
            Else
              ' No plan on that day, so an absence-only entry with no Plan is added.
              dayPlanEntries.Add(New DayPlanEntry() With {.Absence = absence, .Day = absence.Day, .EmploymentId = absence.EmploymentUID})
              addedAbsencesIds.Add(absence.AbsenceUID)
            End If
          End If
        Next

        Return dayPlanEntries
      End Using
    End Function

    Private Function GetEmployments(
      context As Entities,
      filter As PlansFilterParameters
    ) As IEnumerable(Of Employment)
      Dim employmentsIdsQuery = FilterQuery.GetEmploymentsByAssignments(
        context, filter.Businesses, filter.Departments, filter.EmploymentCategories, filter.IntervalStart, filter.IntervalEnd)
      ' Count runs the ID queries; with no IDs the employment and applicability queries are
      ' skipped.
      If employmentsIdsQuery.Count = 0 Then Return New List(Of Employment)
      ' Only employments in Aktiv or Probezeit status are kept.
      Dim allowedStatuses = New Beschäftigungsstatus() {Beschäftigungsstatus.Aktiv, Beschäftigungsstatus.Probezeit}
      Dim employments = GetEmployments(
        context,
        Function(s) employmentsIdsQuery.Contains(s.BeschäftigungUID) AndAlso allowedStatuses.Contains(s.Status))

      ' Adds applicabilities to the same Employment objects in place, so the returned list carries
      ' them.
      FillEmploymentData(context, employments, filter.IntervalStart, filter.IntervalEnd)
      Return employments
    End Function

    ''' <summary>
    ''' The employments that match a query on their rows, named by the employee's nickname, with
    ''' their home business and department.
    ''' </summary>
    Private Shared Function GetEmployments(context As Entities, query As Expressions.Expression(Of Func(Of ADR_Beschäftigungen, Boolean))) As List(Of Employment)
      ' The joins are inner joins: an employment lacking a matching employee, home business or
      ' home department row is left out.
      Return (From employment In context.ADR_BeschäftigungenSet.Where(query)
              Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
              Join business In context.FST_BetriebeSet On employment.StammbetriebUID Equals business.BetriebUID
              Join department In context.FST_AbteilungenSet On employment.StammabteilungUID Equals department.AbteilungUID
              Select New Employment With {
                .EmploymentId = employment.BeschäftigungUID,
                .EmploymentName = employee.Rufname,
                .EmploymentSortId = employment.SortId,
                .Category = CType(employment.Mitarbeiterkategorie, MitarbeiterKategorie),
                .BusinessId = business.BetriebUID,
                .BusinessName = business.Bezeichnung,
                .BusinessSortId = business.SortId,
                .BusinessColor = business.Farbe,
                .DepartmentId = department.AbteilungUID,
                .DepartmentName = department.Bezeichnung,
                .DepartmentSortId = department.SortId,
                .DepartmentColor = department.Farbe}).ToList()
    End Function

    Private Sub FillEmploymentData(context As Entities, employments As IEnumerable(Of Employment), intervalStart As Date, intervalEnd As Date)
      ' The ID sequence is lazy over the given employments and is passed along with them.
      Dim employmentIds = employments.Select(Function(s) s.EmploymentId)
      FillEmploymentApplicabilities(context, employmentIds, employments, intervalStart, intervalEnd)
    End Sub

    Private Sub FillEmploymentApplicabilities(context As Entities, employmentIds As IEnumerable(Of Guid), employments As IEnumerable(Of Employment), intervalStart As Date, intervalEnd As Date)
      ' Builds the home applicability of each employment from its home activity, business,
      ' department and workplace, keyed by employment ID for the lookup below.
      Dim rootApplicabilities = (
          From employment In context.ADR_BeschäftigungenSet
          Where employmentIds.Contains(employment.BeschäftigungUID)
          Select New EmploymentApplicability() With {
            .ActivityId = employment.StammtätigkeitUID,
            .BusinessId = employment.StammbetriebUID,
            .DepartmentId = employment.StammabteilungUID,
            .WorkplaceId = employment.StammarbeitsplatzUID,
            .EmploymentId = employment.BeschäftigungUID
            }) _
            .ToDictionary(Function(k) k.EmploymentId, Function(v) v)

      ' An assignment counts only if it covers the whole interval, with open ends for Nothing; for
      ' an interval from day 1 to day 31, one valid from day 10 is excluded.
      Dim assignments = (
          From applicabilty In context.ADR_EinsetzbarkeitenSet
          Where employmentIds.Contains(applicabilty.BeschäftigungUID) AndAlso (
            applicabilty.GültigVon Is Nothing OrElse applicabilty.GültigVon.Value <= intervalStart) AndAlso (
            applicabilty.GültigBis Is Nothing OrElse applicabilty.GültigBis.Value >= intervalEnd)
          Select New EmploymentApplicability() With {
            .ActivityId = applicabilty.TätigkeitUID,
            .BusinessId = applicabilty.BetriebUID,
            .DepartmentId = applicabilty.AbteilungUID,
            .WorkplaceId = applicabilty.ArbeitsplatzUID,
            .EmploymentId = applicabilty.BeschäftigungUID,
            .Note = applicabilty.Notiz,
            .ValidFrom = applicabilty.GültigVon,
            .ValidUntil = applicabilty.GültigBis
            }).ToList()

      ' The home applicability comes first, followed by the assignments in query order; an
      ' employment without a home row gets only its assignments.
      For Each employment In employments
        Dim rootApplicabilty As EmploymentApplicability = Nothing
        If rootApplicabilities.TryGetValue(employment.EmploymentId, rootApplicabilty) Then
          employment.Applicabilities.Add(rootApplicabilty)
        End If
        employment.Applicabilities.AddRange(assignments.Where(
          Function(s) s.EmploymentId = employment.EmploymentId))
      Next
    End Sub

    Private Class FilterQuery
      Private Shared EmptyQuery As Expressions.Expression(Of Func(Of Plan, Boolean))

      Public Shared Function GetEmploymentsByAssignments(
          context As Entities,
          businesses As IEnumerable(Of Guid),
          departments As IEnumerable(Of Guid),
          categories As IEnumerable(Of MitarbeiterKategorie),
          intervalStart As Date,
          intervalEnd As Date
        ) As IEnumerable(Of Guid)
        ' Nothing means no restriction on that field, while a non-null empty list matches nothing
        ' for that condition.
        Dim businessSelected = businesses IsNot Nothing
        Dim businessIds = If(businesses, New Guid() {})
        Dim departmentSelected = departments IsNot Nothing
        Dim departmentIds = If(departments, New Guid() {})
        ' The same validity filter restricts both the home-based and the assignment-based query.
        Dim employmentQuery = context.ADR_BeschäftigungenSet.Where(GetEmploymentIsValidQuery(intervalStart, intervalEnd))
        Dim employmentIds = (From employment In employmentQuery
                              Where (Not businessSelected OrElse businessIds.Contains(employment.StammbetriebUID)) AndAlso
                                (Not departmentSelected OrElse departmentIds.Contains(employment.StammabteilungUID))
                              Select employment.BeschäftigungUID).ToList()
        ' An employment is also selected when one of its assignments lies in a chosen business and
        ' department and covers the whole interval, even if its home lies elsewhere.
        Dim assignmentEmploymentIds = (From assignment In context.ADR_EinsetzbarkeitenSet
                                      Join employment In employmentQuery
                                      On assignment.BeschäftigungUID Equals employment.BeschäftigungUID
                                      Where (Not businessSelected OrElse businessIds.Contains(assignment.BetriebUID)) AndAlso
                                        (Not departmentSelected OrElse departmentIds.Contains(assignment.AbteilungUID)) AndAlso
                                        (assignment.GültigVon Is Nothing OrElse assignment.GültigVon.Value <= intervalStart) AndAlso
                                        (assignment.GültigBis Is Nothing OrElse assignment.GültigBis.Value >= intervalEnd)
                               Select assignment.BeschäftigungUID).ToList()
        ' Union drops duplicates, so an ID found both by home and by assignment is returned once.
        Return employmentIds.Union(assignmentEmploymentIds)
      End Function

      Private Shared Function GetEmploymentIsValidQuery(
        intervalStart As Date,
        intervalEnd As Date
       ) As Expressions.Expression(Of Func(Of ADR_Beschäftigungen, Boolean))
        ' Rows with Storno set never pass.
        Return Function(s) Not s.Storno AndAlso
            ((s.ProbeVon IsNot Nothing AndAlso s.ProbeVon.Value <= intervalStart) OrElse ((s.Von IsNot Nothing AndAlso s.Von.Value <= intervalStart) OrElse True)) AndAlso
            ((s.ProbeBis IsNot Nothing AndAlso s.ProbeBis.Value >= intervalEnd) OrElse ((s.Bis IsNot Nothing AndAlso s.Bis.Value >= intervalEnd) OrElse True))
      End Function

      Public Shared Function GetPlansQuery(
        employmentIds As IEnumerable(Of Guid),
        intervalStart As Date,
        intervalEnd As Date
      ) As Expressions.Expression(Of Func(Of Plan, Boolean))
        ' Both day bounds are inclusive; the same expression filters local storage and, combined
        ' with the PlanId exclusion, the database.
        Return Function(s) employmentIds.Contains(s.EmploymentId) AndAlso
                           s.Day >= intervalStart AndAlso
                           s.Day <= intervalEnd
      End Function
    End Class
  End Class
End Namespace
