' Builds one summary per business and calendar day in an interval, holding worked, planned and
' required hours and, on request, planned and actual sales. The public method opens a read-only
' context and passes it to a shared helper. GetDays creates an empty summary for each business and
' day and returns them twice: as a flat list and as a lookup keyed by business, then date. Each
' Set step runs its own query, filtered by businesses, departments and interval, and adds the
' amounts into the summaries it finds in that lookup. All steps must run after GetDays, and the
' flat list is what callers receive.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Analysis.Dashboard.Productivity

Namespace Analysis.Dashboard.Productivity
Public Class BusinessDaysRepository : Implements IBusinessDaysRepository
    ''' <summary>
    ''' Each call to GetDaySummaries creates its own context from this factory and disposes it when
    ''' the call ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    Public Function GetDaySummaries(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, loadSales As Boolean) As IList(Of BusinessDaySummary) Implements IBusinessDaysRepository.GetDaySummaries
        ' Count enumerates each sequence; a Nothing or empty businesses or departments list
        ' returns an empty array without touching the database.
        If businesses Is Nothing OrElse businesses.Count = 0 OrElse departments Is Nothing OrElse departments.Count = 0 Then Return {}

        Using context = _contextFactory()
            context.SetAsReadOnly()
            ' The connection is opened once here, so the up to five queries below run on the same
            ' open connection within this Using block.
            context.Database.Connection.Open()

            ' Passing .Date drops any time of day, so the bounds match the midnight dates that
            ' GetDays uses as lookup keys.
            Return GetDaySummaries(context, businesses, departments, intervalStart.Date, intervalEnd.Date, loadSales)
        End Using
    End Function

    Private Shared Function GetDaySummaries(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, loadSales As Boolean) As IList(Of BusinessDaySummary)
        ' Item1 is the flat list that is returned and Item2 is the lookup that the Set steps fill.
        ' Because the days come from the businesses table, requested ids with no matching row get
        ' no summaries.
        Dim daysInfo = GetDays(GetBusinessInfo(context, businesses), intervalStart, intervalEnd)

        SetWorktimeInfo(context, businesses, departments, intervalStart, intervalEnd, daysInfo.Item2)
        SetPlanInfo(context, businesses, departments, intervalStart, intervalEnd, daysInfo.Item2)
        ' Required hours are attributed to the employment's home business and department, not to a
        ' workplace.
        SetRequiredHours(context, businesses, departments, intervalStart, intervalEnd, daysInfo.Item2)

        If loadSales Then
            SetPlanSales(context, businesses, departments, intervalStart, intervalEnd, daysInfo.Item2)
            ' Actual sales are filtered by business only, so they cover every department of the
            ' business.
            SetSales(context, businesses, intervalStart, intervalEnd, daysInfo.Item2)
        End If

        Return daysInfo.Item1
    End Function

    Private Shared Function GetBusinessInfo(context As Entities, businesses As IEnumerable(Of Guid)) As List(Of BusinessInfo)
        Return context.FST_BetriebeSet.
            Where(Function(bus) businesses.Contains(bus.BetriebUID)).
            Select(Function(bus) New BusinessInfo With {.BusinessId = bus.BetriebUID, .RegionId = bus.RegionUID}).
            ToList
    End Function

    Private Class BusinessInfo
        Public Property BusinessId As Guid
        Public Property RegionId As Guid
    End Class

    ''' <summary>
    ''' Both bounds are inclusive and one summary is made per day. For example, a three-day interval
    ''' with two businesses gives six summaries. If intervalStart is after intervalEnd, a business
    ''' still gets an empty inner dictionary but no days.
    ''' </summary>
    Private Shared Function GetDays(businesses As IEnumerable(Of BusinessInfo), intervalStart As Date, intervalEnd As Date) As Tuple(Of List(Of BusinessDaySummary), Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        Dim days = New List(Of BusinessDaySummary)
        Dim daysGrouped = New Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary))

        For Each business In businesses
            Dim businessDaysGrouped = New Dictionary(Of Date, BusinessDaySummary)

            ' Add throws if the same business id appears twice in the businesses sequence.
            daysGrouped.Add(business.BusinessId, businessDaysGrouped)

            Dim day = intervalStart

            Do While day <= intervalEnd

                Dim daySummary = New BusinessDaySummary With {.BusinessId = business.BusinessId, .RegionId = business.RegionId, .Day = day}

                days.Add(daySummary)
                businessDaysGrouped.Add(day, daySummary)

                day = day.AddDays(1)
            Loop

        Next

        Return New Tuple(Of List(Of BusinessDaySummary), Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))(days, daysGrouped)
    End Function

    Private Shared Sub SetWorktimeInfo(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, daysGrouped As Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        ' Counts only approved, non-cancelled, non-pause time records, without corrections, on
        ' workplaces of the requested businesses and departments. Each record contributes its
        ' rounded hours minus its pause duration.
        Dim worktimes = context.ADR_ZeitenSet.
            WithoutCorrections.
            Join(context.FST_ArbeitsplätzeSet, Function(time) time.ArbeitsplatzUID, Function(workplace) workplace.ArbeitsplatzUID, Function(time, workplace) New With {.time = time, .workplace = workplace}).
            Where(Function(info) Not info.time.Storno AndAlso Not info.time.Pause AndAlso businesses.Contains(info.workplace.BetriebUID) AndAlso departments.Contains(info.workplace.AbteilungUID) AndAlso info.time.Status = ZeitenStatusEinsatz.Genehmigt AndAlso info.time.Buchungsdatum >= intervalStart AndAlso info.time.Buchungsdatum <= intervalEnd).
            Select(Function(info) New With {.BetriebUID = info.workplace.BetriebUID, .Buchungsdatum = info.time.Buchungsdatum, .Stunden = info.time.GerundetStd - info.time.Pausendauer}).
            ToList
        ' For an empty list this evaluates to -1, so the loop body does not run.
        Dim timesCount = worktimes.Count - 1

        For i = 0 To timesCount
            Dim time = worktimes(i)
            ' The inner lookup needs Buchungsdatum to be a plain date. The query's interval filter
            ' keeps the day within the keys that GetDays created.
            Dim daySummary = daysGrouped(time.BetriebUID)(time.Buchungsdatum)

            daySummary.WorkedHours += time.Stunden
        Next

    End Sub

    Private Shared Sub SetPlanInfo(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, daysGrouped As Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        ' Only plans whose Planstatus is in this integer list are counted.
        Dim planStateOk = Plans.GetOkPlanStateIntegers
        ' A missing Stunden or Pause value counts as 0. For example, Stunden 8 with Pause Nothing
        ' adds 8, and Stunden Nothing with Pause 0.5 adds -0.5.
        Dim plannedTimes = context.PläneSet.
            Join(context.FST_ArbeitsplätzeSet, Function(plan) plan.ArbeitsplatzUID, Function(workplace) workplace.ArbeitsplatzUID, Function(plan, workplace) New With {.plan = plan, .workplace = workplace}).
            Where(Function(info) businesses.Contains(info.workplace.BetriebUID) AndAlso departments.Contains(info.workplace.AbteilungUID) AndAlso planStateOk.Contains(info.plan.Planstatus) AndAlso info.plan.Buchungsdatum >= intervalStart AndAlso info.plan.Buchungsdatum <= intervalEnd).
            Select(Function(info) New With {.BetriebUID = info.workplace.BetriebUID, .Buchungsdatum = info.plan.Buchungsdatum, .Stunden = If(info.plan.Stunden, 0) - If(info.plan.Pause, 0)}).
            ToList
        Dim plansCount = plannedTimes.Count - 1

        For i = 0 To plansCount
            Dim plan = plannedTimes(i)
            Dim daySummary = daysGrouped(plan.BetriebUID)(plan.Buchungsdatum)

            daySummary.PlannedHours += plan.Stunden
        Next

    End Sub

    Private Shared Sub SetPlanSales(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, daysGrouped As Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        ' Planned sales are tied to a business and department through their workplace, and a
        ' missing Geplant value adds 0.
        Dim plannedSales = context.UmsatzVorcastsSet.
            Join(context.FST_ArbeitsplätzeSet, Function(sale) sale.ArbeitsplatzUID, Function(workplace) workplace.ArbeitsplatzUID, Function(sale, workplace) New With {.sale = sale, .workplace = workplace}).
            Where(Function(info) businesses.Contains(info.workplace.BetriebUID) AndAlso departments.Contains(info.workplace.AbteilungUID) AndAlso info.sale.Datum >= intervalStart AndAlso info.sale.Datum <= intervalEnd).
            Select(Function(info) New With {.BetriebUID = info.workplace.BetriebUID, .Datum = info.sale.Datum, .Umsatz = If(info.sale.Geplant, 0)}).
            ToList
        Dim plannedSalesCount = plannedSales.Count - 1

        For i = 0 To plannedSalesCount
            Dim plannedSale = plannedSales(i)
            Dim daySummary = daysGrouped(plannedSale.BetriebUID)(plannedSale.Datum)

            daySummary.PlannedSales += plannedSale.Umsatz
        Next

    End Sub

    Private Shared Sub SetSales(context As Entities, businesses As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, daysGrouped As Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        ' Daily sales totals have no workplace. They reach a business through the matching table,
        ' and the gross amount is used.
        Dim sales = context.TagesumsatzsummenSet.
            Join(context.ZeitraumUmsätzeMatchingSet, Function(sale) sale.MatchingUID, Function(matching) matching.MatchingUID, Function(sale, matching) New With {.sale = sale, .matching = matching}).
            Where(Function(info) businesses.Contains(info.matching.BetriebUID) AndAlso info.sale.Datum >= intervalStart AndAlso info.sale.Datum <= intervalEnd).
            Select(Function(info) New With {.BetriebUID = info.matching.BetriebUID, .Datum = info.sale.Datum, .Umsatz = info.sale.BruttoUmsatz}).
            ToList
        Dim salesCount = sales.Count - 1

        For i = 0 To salesCount
            Dim sale = sales(i)
            Dim daySummary = daysGrouped(sale.BetriebUID)(sale.Datum)

            daySummary.Sales += sale.Umsatz
        Next

    End Sub

    Private Shared Sub SetRequiredHours(context As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, daysGrouped As Dictionary(Of Guid, Dictionary(Of Date, BusinessDaySummary)))
        ' Loads target-hour rows of non-cancelled employments whose home business and department
        ' were requested. It also loads the employment dates and status so that validity can be
        ' checked per row after loading.
        Dim required = context.ADR_SollzeitenSet.
            Join(context.ADR_BeschäftigungenSet, Function(req) req.BeschäftigungUID, Function(employment) employment.BeschäftigungUID, Function(req, employment) New With {.req = req, .employment = employment}).
            Where(Function(info) info.req.Datum >= intervalStart AndAlso info.req.Datum <= intervalEnd AndAlso Not info.employment.Storno AndAlso businesses.Contains(info.employment.StammbetriebUID) AndAlso departments.Contains(info.employment.StammabteilungUID)).
            Select(Function(info) New With {.Datum = info.req.Datum, .StammbetriebUID = info.employment.StammbetriebUID, .SollStunden = info.req.SollStunden, .Von = info.employment.Von, .Bis = info.employment.Bis, .ProbeVon = info.employment.ProbeVon, .ProbeBis = info.employment.ProbeBis, .Status = info.employment.Status}).
            ToList
        Dim requiredCount = required.Count - 1

        For i = 0 To requiredCount
            Dim req = required(i)

            ' A row is counted only if IsEmploymentOk accepts the employment's status, start and
            ' end dates and probation dates for that row's date. Otherwise its target hours are
            ' skipped.
            If Models.Validation.Employments.IsEmploymentOk(req.Status, req.Von, req.Bis, req.ProbeVon, req.ProbeBis, req.Datum) Then
                ' The lookup uses the home business, which the query restricted to the requested
                ' businesses.
                Dim daySummary = daysGrouped(req.StammbetriebUID)(req.Datum)

                daySummary.RequiredHours += req.SollStunden
            End If

        Next

    End Sub

End Class
End Namespace
