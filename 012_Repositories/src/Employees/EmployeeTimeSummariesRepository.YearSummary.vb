Imports Models.Employees

Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Namespace Employees

  Partial Public Class EmployeeTimeSummariesRepository
    Implements IEmployeeTimeSummariesRepository

    ''' <summary>
    ''' Builds one summary per calendar year touched by the range, for a single employment: five
    ''' sets are loaded, spread over every day of the range, summed per year and given a running
    ''' balance. Rows are matched to days by exact Date equality, so a booking whose date is not
    ''' fromYear plus whole days falls on no day and counts toward no year.
    ''' </summary>
    Public Function GetYearTimesSummary(employmentId As Guid, fromYear As Date, untilYear As Date,
                                        worktimesStates As IEnumerable(Of ZeitenStatusEinsatz),
                                        planStates As IEnumerable(Of PlanStatus),
                                        absenceStates As IEnumerable(Of FehlzeitenStatus),
                                        Optional getDeletedTimes As Boolean = False) As IEnumerable(Of YearTimesSummary) Implements IEmployeeTimeSummariesRepository.GetYearTimesSummary

      ' All queries and the returned list are completed inside this block, since the context is
      ' disposed at its end.
      Using context As Entities = _contextFactory.Invoke

        context.SetAsReadOnly()

        ' Opening the connection here lets the queries below share one connection until the
        ' context is disposed.
        context.Database.Connection.Open()

        ' A null state list becomes empty, so Contains matches nothing and no worktimes are
        ' returned, rather than leaving them unfiltered.
        Dim worktimesStateIds = If(worktimesStates, New ZeitenStatusEinsatz() {}).Select(Function(s) CInt(s))

        ' Net hours of each worktime are GerundetStd minus Pausendauer; break rows are excluded,
        ' and cancelled rows count only when getDeletedTimes is True.
        Dim worktimes = context.ADR_ZeitenSet.
                                WithoutCorrections.
                                Where(Function(x) x.BeschäftigungUID = employmentId AndAlso
                                        x.Buchungsdatum >= fromYear AndAlso
                                        x.Buchungsdatum <= untilYear AndAlso
                                        worktimesStateIds.Contains(x.Status) AndAlso
                                        (getDeletedTimes OrElse Not x.Storno) AndAlso
                                        Not x.Pause).
                                Select(Function(x) New With {x.BeschäftigungUID,
                                                             x.Buchungsdatum,
                                                             .Stunden = x.GerundetStd - x.Pausendauer}).
                                ToList()

        ' As with worktimes, a null plan state list yields no plans at all.
        Dim planStateIds = If(planStates, New PlanStatus() {}).Select(Function(s) CInt(s))

        ' Plan hours net of the break, with either value missing counted as 0; for example, 8
        ' hours with no break give 8, and 8 with 0.5 give 7.5.
        Dim worktimesPlan = context.PläneSet.
                                 Where(Function(x) x.BeschäftigungUID = employmentId AndAlso
                                          x.Buchungsdatum >= fromYear AndAlso
                                          x.Buchungsdatum <= untilYear AndAlso
                                          planStateIds.Contains(x.Planstatus)).
                                  Select(Function(x) New With {x.BeschäftigungUID,
                                                               x.Buchungsdatum,
                                                               .Stunden = (If(x.Stunden, 0.0) - If(x.Pause, 0.0))}).
                                  ToList()

        ' A null absence state list likewise yields no absences.
        Dim absenceStateIds = If(absenceStates, New FehlzeitenStatus() {}).Select(Function(s) CInt(s))

        ' Absences are selected only by start date, so one spanning several days counts only on
        ' its first day; Fehltag and Zeitkontofaktor come from the linked FST_Fehlgründe row.
        Dim absences = context.ADR_FehlzeitenSet.
                                Where(Function(x) x.BeschäftigungUID = employmentId AndAlso
                                      absenceStateIds.Contains(x.Status) AndAlso
                                      x.StartDatum >= fromYear AndAlso
                                      x.StartDatum <= untilYear).
                                Select(Function(x) New With {x.BeschäftigungUID,
                                                             x.StartDatum,
                                                             x.FST_Fehlgründe.Fehltag,
                                                             x.FST_Fehlgründe.Zeitkontofaktor}).
                                ToList()

        ' Target rows per day; each day contributes FehlVorgabeStunden minus SollStunden to
        ' DebitHours, so for example 8 and 6 give 2.
        Dim debits = context.ADR_SollzeitenSet.
                                Where(Function(x) x.BeschäftigungUID = employmentId AndAlso
                                      x.Datum >= fromYear AndAlso
                                      x.Datum <= untilYear).
                                Select(Function(x) New With {x.Datum,
                                                             x.BeschäftigungUID,
                                                             x.FehlVorgabeStunden,
                                                             x.SollStunden}).
                                ToList()

        ' Each day's allowance hours feed AllowanceHours of its year.
        Dim allowances = context.ADR_ZeitkontoAusgleicheSet.
                                Where(Function(x) x.BeschäftigungUID = employmentId AndAlso
                                      x.Datum >= fromYear AndAlso
                                      x.Datum <= untilYear).
                                Select(Function(x) New With {x.Datum,
                                                             x.BeschäftigungUID,
                                                             x.Stunden}).
                                ToList()

        Dim allDates As New List(Of Date)

        ' If fromYear is after untilYear, no days are produced and the result is empty.
        Dim adate = fromYear
        ' Each step adds 24 hours, so every listed day keeps the time of day of fromYear.
        While adate <= untilYear
          allDates.Add(adate)
          adate = adate.AddDays(1)
        End While

        ' Every day from fromYear to untilYear gets a row, so days and years without bookings
        ' still appear with zeros. Only the first absence, debit and allowance found for a day is
        ' counted; further ones on the same day are ignored.
        Dim worktimesGrouped = From x In allDates
                               Group Join w In worktimes On x Equals w.Buchungsdatum Into WorkHours = Sum(w.Stunden)
                               Group Join p In worktimesPlan On x Equals p.Buchungsdatum Into PlanHours = Sum(p.Stunden)
                               Let absence = absences.FirstOrDefault(Function(fz) fz.StartDatum = x)
                               Let debit = debits.FirstOrDefault(Function(sz) sz.Datum = x)
                               Let allowance = allowances.FirstOrDefault(Function(za) za.Datum = x)
                               Select Datum = x,
                                      WorkHours,
                                      PlanHours,
                                      AbsenceHours = If(absence Is Nothing OrElse absence.Fehltag <> 2, 0.0, absence.Zeitkontofaktor),
                                      DebitHours = If(debit Is Nothing, 0.0, debit.FehlVorgabeStunden - debit.SollStunden),
                                      AllowanceHours = If(allowance Is Nothing, 0.0, allowance.Stunden)

        ' Declared here so the lambda below can accumulate into it across the years.
        Dim runningBalance As Double
        ' worktimesGrouped is a deferred in-memory query and runs here. A day counts absence hours
        ' only when Fehltag equals 2, and the value is then Zeitkontofaktor itself, not multiplied
        ' by any target hours. Daily values are summed per year, so for example 365 days with a
        ' debit of 0.5 give 182.5. The sorted list is materialized so that balances can be written
        ' into it.
        Dim result = (From x In worktimesGrouped
                      Group By Year = x.Datum.Year
                      Into WorkHours = Sum(x.WorkHours),
                           PlanHours = Sum(x.PlanHours),
                           AbsenceHours = Sum(x.AbsenceHours),
                           DebitHours = Sum(x.DebitHours),
                           AllowanceHours = Sum(x.AllowanceHours)
                      Order By Year
                      Select summary = New YearTimesSummary(employmentId,
                                                            Year,
                                                            WorkHours,
                                                            PlanHours,
                                                            AbsenceHours,
                                                            DebitHours,
                                                            AllowanceHours)
                      Order By summary.Year).ToList()

        ' Running balance across years; it relies on result being sorted by year. For example,
        ' differences 5, -3 and 4 give BalanceHours 5, 2 and 6.
        runningBalance = 0.0
        ' DifferenceHours is computed by YearTimesSummary from the sums passed to its constructor;
        ' BalanceHours is written onto the objects held in result, so the returned list carries
        ' it.
        result.ForEach(Sub(s)
                         runningBalance += s.DifferenceHours
                         s.BalanceHours = runningBalance
                       End Sub)
        ' result is already a list, so returning from inside Using is not affected when the
        ' context is disposed.
        Return result

      End Using

    End Function


  End Class

End Namespace
