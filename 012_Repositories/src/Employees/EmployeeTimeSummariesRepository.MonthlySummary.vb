' Builds per-month hour totals for each requested employment over a date interval. Worked times,
' plans, absences, target times and time-account compensations are each loaded once for all
' employments in the interval, then split per employment in memory. A day list spanning the
' interval drives a per-day join, and the days are grouped into year/month summaries. A running
' balance is then carried across each employment's months in order.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Employees

Namespace Employees

  Partial Public Class EmployeeTimeSummariesRepository
    Implements IEmployeeTimeSummariesRepository

    ''' <summary>
    ''' A null employment list returns an empty result. A null state list becomes an empty array, so
    ''' its source never matches and contributes zero hours.
    ''' </summary>
    Public Function GetMonthlyTimesSummary(employments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date,
                                               worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), planStates As IEnumerable(Of PlanStatus), absenceStates As IEnumerable(Of FehlzeitenStatus),
                                               Optional getDeletedTimes As Boolean = False) As IEnumerable(Of MonthlyTimesSummary) Implements IEmployeeTimeSummariesRepository.GetMonthlyTimesSummary

      ' Wenn die Liste der Einsätze Nothing ist, dann muss man nicht weitermachen

      If employments Is Nothing Then Return {}

      Using context = _contextFactory.Invoke
        context.SetAsReadOnly
        ' With the connection opened explicitly, the context keeps it open for the five queries
        ' below instead of opening and closing it per query.
        context.Database.Connection.Open()

        ' -------------------------------------------
        ' Die Daten aus der Datenbank lesen
        ' und als Tupels aufbereiten
        ' -------------------------------------------

        ' Erst die Zeiten

        Dim worktimesStateValues = If(worktimesStates, New ZeitenStatusEinsatz() {}).Select(Function(ste) CType(ste, Integer))

        ' Break rows are excluded and the break duration is subtracted from the rounded hours.
        ' Cancelled rows count only when getDeletedTimes is set.
        Dim worktimeData =
          context.ADR_ZeitenSet.WithoutCorrections.
            Where(Function(x) employments.Contains(x.BeschäftigungUID) _
                    AndAlso x.Buchungsdatum >= intervalStart AndAlso x.Buchungsdatum <= intervalEnd _
                    AndAlso worktimesStateValues.Contains(x.Status) _
                    AndAlso (getDeletedTimes OrElse Not x.Storno) AndAlso Not x.Pause).
            Select(Function(x) New With {x.BeschäftigungUID, x.Buchungsdatum, .Stunden = x.GerundetStd - x.Pausendauer}).
            ToList

        ' Dann die Pläne

        Dim planStateValues = If(planStates, New PlanStatus() {}).Select(Function(ste) CType(ste, Integer))

        ' A missing hours or break value counts as 0, so a plan with 6 hours and no break yields
        ' 6.
        Dim planData =
          context.PläneSet.
            Where(Function(x) employments.Contains(x.BeschäftigungUID) _
                    AndAlso x.Buchungsdatum >= intervalStart AndAlso x.Buchungsdatum <= intervalEnd _
                    AndAlso planStateValues.Contains(x.Planstatus)).
            Select(Function(x) New With {x.BeschäftigungUID, x.Buchungsdatum, .Stunden = If(x.Stunden, 0.0) - If(x.Pause, 0.0)}).
            ToList

        ' Dann die Fehlzeiten

        Dim absenceStateValues = If(absenceStates, New FehlzeitenStatus() {}).Select(Function(ste) CType(ste, Integer))

        ' Absences are selected only by start date, so one starting before intervalStart is not
        ' included.
        Dim absenceData =
          context.ADR_FehlzeitenSet.
            Where(Function(x) employments.Contains(x.BeschäftigungUID) _
                    AndAlso absenceStateValues.Contains(x.Status) _
                    AndAlso x.StartDatum >= intervalStart AndAlso x.StartDatum <= intervalEnd).
            Select(Function(x) New With {x.BeschäftigungUID, x.StartDatum, x.FST_Fehlgründe.Fehltag, x.FST_Fehlgründe.Zeitkontofaktor}).
            ToList

        ' - die Sollzeiten
        Dim targetTimeData =
          context.ADR_SollzeitenSet.
            Where(Function(x) employments.Contains(x.BeschäftigungUID) _
                    AndAlso x.Datum >= intervalStart AndAlso x.Datum <= intervalEnd).
            Select(Function(x) New With {x.Datum, x.BeschäftigungUID, x.FehlVorgabeStunden, x.SollStunden}).
            ToList

        ' - die Zeitkontoausgleiche
        Dim timeAccountCompensationData =
          context.ADR_ZeitkontoAusgleicheSet.
            Where(Function(x) employments.Contains(x.BeschäftigungUID) _
                    AndAlso x.Datum >= intervalStart AndAlso x.Datum <= intervalEnd).
            Select(Function(x) New With {x.Datum, x.BeschäftigungUID, x.Stunden}).
            ToList

        ' Die Liste der betrachteten Tage

        Dim dateList As New List(Of Date)

        ' Both ends are inclusive. If intervalStart is after intervalEnd, the list stays empty and
        ' no summaries are produced. The generated values must equal booking dates exactly for the
        ' joins below to match.
        Dim currentDate = intervalStart
        Do While currentDate <= intervalEnd
          dateList.Add(currentDate)
          currentDate = currentDate.AddDays(1)
        Loop

        Dim result As New List(Of MonthlyTimesSummary)

        ' Each occurrence in the list produces its own set of summaries, so a duplicated
        ' employment appears twice in the result.
        For Each employment In employments

          ' Die Tupels für den gerade betrachteten Einsatz

          Dim employmentWorktimeData = worktimeData.Where(Function(x) x.BeschäftigungUID = employment)
          ' Compensations are not pre-filtered here; the employment check sits inside their lookup
          ' below.
          Dim employmentPlanData = planData.Where(Function(x) x.BeschäftigungUID = employment)
          ' Only the first absence and the first target row of a day are used. Day absence is
          ' Fehltag × Zeitkontofaktor × FehlVorgabeStunden, for example 0.5 × 1 × 8 = 4, and it is
          ' 0 when that day has no target row.
          Dim employmentAbsenceData = absenceData.Where(Function(x) x.BeschäftigungUID = employment)
          Dim employmentTargetData = targetTimeData.Where(Function(x) x.BeschäftigungUID = employment)

          ' Für jeden Tag werden Zeiten und Pläne aufaddiert,
          ' Fehlzeit, Sollzeit und Zeitkontoausgleich zugeordnet,
          ' danach je Monat summiert

          Dim monthlySummaries =
            (From currentDay In dateList
             Group Join worktime In employmentWorktimeData On currentDay Equals worktime.Buchungsdatum Into DayWorktime = Sum(worktime.Stunden)
             Group Join plan In employmentPlanData On currentDay Equals plan.Buchungsdatum Into DayPlan = Sum(plan.Stunden)
             Let absence = employmentAbsenceData.FirstOrDefault(Function(z) z.StartDatum = currentDay)
             Let target = employmentTargetData.FirstOrDefault(Function(z) z.Datum = currentDay)
             Let compensation = timeAccountCompensationData.FirstOrDefault(Function(z) z.BeschäftigungUID = employment AndAlso z.Datum = currentDay)
             Select BookingDate = currentDay,
                    DayWorktime,
                    DayPlan,
                    DayAbsence = If(absence Is Nothing OrElse target Is Nothing, 0.0, absence.Fehltag * absence.Zeitkontofaktor * target.FehlVorgabeStunden),
                    DayTarget = If(target Is Nothing, 0.0, target.SollStunden),
                    DayCompensation = If(compensation Is Nothing, 0.0, compensation.Stunden)
             Group By SummaryYear = BookingDate.Year, SummaryMonth = BookingDate.Month
             Into WorktimeHours = Sum(DayWorktime),
                  PlanHours = Sum(DayPlan),
                  AbsenceHours = Sum(DayAbsence),
                  TargetHours = Sum(DayTarget),
                  CompensationHours = Sum(DayCompensation)
             Order By SummaryYear * 100 + SummaryMonth
             Select New MonthlyTimesSummary With {
               .EmploymentUID = employment,
               .Year = SummaryYear,
               .Month = SummaryMonth,
               .WorkedHours = WorktimeHours,
               .PlanHours = PlanHours,
               .AbsenceHours = AbsenceHours,
               .RequiredHours = TargetHours,
               .CompensationHours = CompensationHours
             }).ToList

          ' The balance restarts at zero for each employment and covers only the months inside the
          ' interval.
          Dim runningBalance = 0.0

          ' Months are already in chronological order because year*100+month sorts, for example,
          ' year 5 month 12 (512) before year 6 month 1 (601). Every month touched by the interval
          ' gets a summary, even when it has no data.
          For Each item In monthlySummaries
            ' With a month difference of -2 and compensation 1, followed by a month with
            ' difference 3, the balances are -1 and then 2.
            runningBalance += item.DifferenceHours + item.CompensationHours
            item.BalanceHours = runningBalance
          Next

          result.AddRange(monthlySummaries)

        Next

        ' The result is grouped by employment in list order, with each employment's months in
        ' ascending order.
        Return result

      End Using

    End Function

  End Class

End Namespace
