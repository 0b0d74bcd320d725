' Builds a day-by-day time-account history for one employment over an inclusive date range.
' GetDayTimes loads work-time entries, target hours, absences and compensation bookings for the
' range in four separate queries. It then walks each calendar day in memory and merges these into
' one DayTimesSummary per day. The running balance starts at zero on from, so it is relative to
' the range.
Imports Repositories.Mappers
Imports Models.Employees
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports ZeitenStundenView = Lorvator.DataModels.OutputCache.ZeitenStundenView
Imports AbsencesSummary = Models.Employees.AbsencesSummary

Namespace Employees

    Partial Public Class EmployeeTimeSummariesRepository
        Implements IEmployeeTimeSummariesRepository


        ''' <summary>
        ''' Berechnet für jeden Tag in der angegbenen Periode die Summe der Zeit- bzw. Fehlzeiten-Einträge
        ''' </summary>
        Private Shared Function GetDayTimes(context As Entities, employmentId As Guid, from As Date, until As Date, worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), absenceStates As IEnumerable(Of FehlzeitenStatus), getDeletedTimes As Boolean) As IEnumerable(Of DayTimesSummary)

            ' The list includes both from and until; if until lies before from, it stays empty and
            ' no rows are returned.
            Dim dayList As New List(Of Date)
            ' The days below are matched by exact Date equality, so entries only match days
            ' carrying the same time part as from.
            Dim d = from
            While d <= until
                dayList.Add(d)
                d = d.AddDays(1)
            End While

            ' The enum values become Integers so that Contains in the query compares them against
            ' the integer Status column.
            Dim worktimesStatesList = worktimesStates.Cast(Of Integer).ToList
            'Zeiten nach Tag
            Dim worktimeEntries = (From time In context.ADR_ZeitenSet.WithoutCorrections()
                                    Where time.BeschäftigungUID = employmentId AndAlso
                                          time.Buchungsdatum >= from AndAlso time.Buchungsdatum <= until AndAlso
                                          worktimesStatesList.Contains(time.Status) AndAlso (getDeletedTimes OrElse Not time.Storno) AndAlso Not time.Pause
                                    Select time.BeschäftigungUID, time.ZeitUID, Bookingdate = time.Buchungsdatum, Hours = time.GerundetStd - time.Pausendauer, state = CType(time.Status, ZeitenStatusEinsatz)).ToList
            'Sollzeiten nach Tag
            Dim targetTimes = (From x In context.ADR_SollzeitenSet Where x.BeschäftigungUID = employmentId AndAlso
                x.Datum >= from AndAlso
                x.Datum <= until
                Select x.Datum,
                       x.BeschäftigungUID,
                       x.FehlVorgabeStunden,
                       x.SollStunden
                         ).ToList
            ' This is the same Integer conversion, applied to the absence states used to filter
            ' FehlzeitenStatus.
            Dim absenceStatesList = absenceStates.Cast(Of Integer).ToList
            'Fehlzeit: Alle Fehlzeiten der Beschäftigung
            Dim absenceEntries = (From x In context.ADR_FehlzeitenSet Where x.BeschäftigungUID = employmentId AndAlso
            absenceStatesList.Contains(x.Status) AndAlso
            x.StartDatum >= from AndAlso
            x.StartDatum <= until
                     Select x.BeschäftigungUID,
                       x.StartDatum,
                       x.FST_Fehlgründe.Fehltag,
                       x.FST_Fehlgründe.Zeitkontofaktor
                             ).ToList
            'Ausgleichsbuchungen der Beschäftigung
            Dim compensations = (From x In context.ADR_ZeitkontoAusgleicheSet Where x.BeschäftigungUID = employmentId AndAlso
                x.Datum >= from AndAlso
                x.Datum <= until
                Select x.Datum,
                   x.BeschäftigungUID,
                   x.Stunden
                        ).ToList
            'History summary list
            Dim results As New List(Of DayTimesSummary)
            'Actual day loop for building the summary
            Dim balanceHours As Double = 0
            ' All four lists are already in memory here, and each day filters them again, so the
            ' cost grows with days times entries.
            For Each day As Date In dayList
                Dim dayWorktimeTimes = worktimeEntries.Where(Function(x) x.Bookingdate = day)
                Dim dayAbsencePeriods = absenceEntries.Where(Function(x) x.StartDatum = day)
                Dim dayTargetTimes = targetTimes.FirstOrDefault(Function(x) x.Datum = day)
                Dim targetHours = If(dayTargetTimes?.SollStunden, 0)
                ' The Fehltag values of absences starting that day are summed and then scaled by
                ' the day's FehlVorgabeStunden. For example, 0.5 and 1 with 8 target-absence hours
                ' give 12. A day without a Sollzeiten row gets 0.
                Dim absenceHours As Double = If(dayAbsencePeriods Is Nothing OrElse dayTargetTimes Is Nothing, 0, dayAbsencePeriods.Sum(Function(x) x.Fehltag) * dayTargetTimes.FehlVorgabeStunden)
                ' Entries in state Bearbeitet add no hours, but their IDs still go into WorktimeIds.
                Dim worktimeHours = dayWorktimeTimes.Where(Function(x) x.state <> ZeitenStatusEinsatz.Bearbeitet).Sum(Function(x) x.Hours)
                ' Compensation bookings for the day are summed separately so they can move the
                ' balance without changing DifferenceHours.
                Dim compensationHours = compensations.Where(Function(x) x.Datum = day).Sum(Function(z) z.Stunden)
                ' For example, 6 worked, 0 absence and 8 target hours give -2.
                Dim differenceHours = worktimeHours + absenceHours - targetHours
                ' The balance carries over from earlier days and also adds compensation. With -2
                ' difference and +2 compensation, the balance stays unchanged for that day.
                balanceHours += differenceHours + compensationHours
                Dim summaryRow As New DayTimesSummary With {
                    .EmploymentId = employmentId,
                    .Day = day,
                    .AbsenceHours = absenceHours,
                    .RequiredHours = targetHours,
                    .DifferenceHours = differenceHours,
                    .WorkedHours = worktimeHours,
                    .BalanceHours = balanceHours,
                    .WorktimeIds = dayWorktimeTimes.Select(Function(x) x.ZeitUID).Distinct().ToList(),
                    .CompensationHours = compensationHours
            }
                ' A row is added for every day, including days with no entries, which show zeros
                ' and the carried balance.
                results.Add(summaryRow)
            Next
            ' The rows come out in ascending day order, starting at from.
            Return results
        End Function

    End Class

End Namespace
