Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.TimeAccounts

Namespace TimeAccounts

    ''' <summary>
    ''' The bookings of the time accounts: worked, absent, required and equalized hours and days of
    ''' each day, counted within each employment's account period (ZeitkontoVon to ZeitkontoBis, open
    ''' where not set) up to the end of the asked interval.
    ''' </summary>
    Partial Public Class TimeAccountsRepository

        ''' <summary>
        ''' Sums only the worked times in the given state, one Saldo per id. StundenStart covers
        ''' every entry from the start of the account period up to the day before startDay.
        ''' </summary>
        Public Function GetWorktimeSaldo(employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date, state As ZeitenStatusEinsatz) As Dictionary(Of Guid, Saldo) Implements Models.TimeAccountsRepository.ITimeAccountsRepository.GetWorktimeSaldo
            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()
                Return ToSaldos(employmentUIDs, GetWorktimes(dbContext, employmentUIDs, startDay, endDay, state), startDay, endDay)
            End Using
        End Function

        ''' <summary>
        ''' Same shape as GetWorktimeSaldo, but over the full balance: approved worked times,
        ''' absences and equalizations, less the required time.
        ''' </summary>
        Public Function GetBalanceSaldo(employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As Dictionary(Of Guid, Saldo) Implements Models.TimeAccountsRepository.ITimeAccountsRepository.GetBalanceSaldo
            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()
                Return ToSaldos(employmentUIDs, GetBalance(dbContext, employmentUIDs, startDay, endDay), startDay, endDay)
            End Using
        End Function

        ''' <summary>
        ''' One summary per employment and month of the year up to the deadline; SaldoHours carries
        ''' the balance on from the hours before the year.
        ''' </summary>
        Public Function GetMonthlySummaries(year As Integer, deadline As Date, employments As IEnumerable(Of Guid)) As IEnumerable(Of MonthSummary) Implements Models.TimeAccountsRepository.ITimeAccountsRepository.GetMonthlySummaries
            ' No employments means an empty list instead of an exception.
            If employments Is Nothing Then Return New List(Of MonthSummary)
            Dim yearStart As New Date(year, 1, 1)
            ' The deadline is cut at the last day of the year. If the deadline lies before the
            ' year starts, lastDay is before yearStart and no month is produced.
            Dim lastDay = If(deadline < yearStart.AddYears(1), deadline, yearStart.AddYears(1).AddDays(-1))
            Dim result As New List(Of MonthSummary)

            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()
                ' The connection is opened once so that the many queries below share it, instead
                ' of each one opening and closing it.
                dbContext.Database.Connection.Open()
                ' Every source reads all entries up to lastDay from the start of the account
                ' period, so entries before the year are available for the opening saldo.
                Dim worked = GetWorktimes(dbContext, employments, yearStart, lastDay, ZeitenStatusEinsatz.Genehmigt)
                Dim absent = GetFehlzeiten(dbContext, employments, yearStart, lastDay)
                Dim required = GetSollZeiten(dbContext, employments, yearStart, lastDay)
                Dim equalized = GetEqualizations(dbContext, employments, yearStart, lastDay)
                ' Required time is negated, so summing balance gives worked plus absent plus
                ' equalized hours less the required hours.
                Dim balance = worked.Concat(absent).Concat(equalized).Concat(required.Select(Function(x) New AbsenceEntry With {.EmploymentUID = x.EmploymentUID, .Day = x.Day, .Hours = -x.Hours, .Days = -x.Days}))

                For Each employment In employments
                    ' The opening saldo of the year is the sum of all balance hours before
                    ' yearStart.
                    Dim saldo = balance.Where(Function(x) x.EmploymentUID = employment AndAlso x.Day < yearStart).Sum(Function(x) x.Hours)
                    ' Runs over the months 1 to lastDay's month. Because no entry lies after
                    ' lastDay, the month number alone identifies the month within the year.
                    For monthOfYear As Integer = 1 To If(lastDay < yearStart, 0, lastDay.Month)
                        Dim inMonth = Function(x As AbsenceEntry) x.EmploymentUID = employment AndAlso x.Day >= yearStart AndAlso x.Day.Month = monthOfYear
                        Dim summary As New MonthSummary With {
                            .EmploymentUID = employment,
                            .Month = monthOfYear,
                            .WorkedHours = worked.Where(inMonth).Sum(Function(x) x.Hours),
                            .WorkedDays = worked.Where(inMonth).Sum(Function(x) x.Days),
                            .AbsenceHours = absent.Where(inMonth).Sum(Function(x) x.Hours),
                            .AbsenceDays = absent.Where(inMonth).Sum(Function(x) x.Days),
                            .RequiredHours = required.Where(Function(x) x.EmploymentUID = employment AndAlso x.Day >= yearStart AndAlso x.Day.Month = monthOfYear).Sum(Function(x) x.Hours),
                            .RequiredDays = required.Where(Function(x) x.EmploymentUID = employment AndAlso x.Day >= yearStart AndAlso x.Day.Month = monthOfYear).Sum(Function(x) x.Days),
                            .EqualizationHours = equalized.Where(inMonth).Sum(Function(x) x.Hours),
                            .EqualizationDays = equalized.Where(inMonth).Sum(Function(x) x.Days)}
                        ' The difference leaves equalizations out; they enter only the running
                        ' saldo.
                        summary.DifferenceHours = summary.WorkedHours + summary.AbsenceHours - summary.RequiredHours
                        summary.DifferenceDays = summary.WorkedDays + summary.AbsenceDays - summary.RequiredDays
                        ' For example, an opening saldo of 10 with 160 worked, 8 absent, 168
                        ' required and -5 equalized hours gives a difference of 0 and a saldo of
                        ' 5.
                        saldo += summary.DifferenceHours + summary.EqualizationHours
                        summary.SaldoHours = saldo
                        result.Add(summary)
                    Next
                Next
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The balance in hours that each employment gained from startDate through endDate.
        ''' </summary>
        Private Function CalculateDaySaldo(employmentIds As IEnumerable(Of Guid), day As Date, startDate As Date, endDate As Date, dbContext As Entities) As IList(Of EmploymentDaySaldo)
            ' Only the change from startDate through endDate is kept; the starting balance is
            ' dropped. day only labels each result.
            Return ToSaldos(employmentIds, GetBalance(dbContext, employmentIds, startDate, endDate), startDate, endDate).
                Select(Function(x) New EmploymentDaySaldo With {.Day = day, .EmploymentId = x.Key, .Saldo = x.Value.StundenDelta}).ToList()
        End Function

        ''' <summary>
        ''' Start (before startDay) and change (startDay through endDay) of the entries, one saldo for
        ''' each employment asked for.
        ''' </summary>
        Private Shared Function ToSaldos(employmentUIDs As IEnumerable(Of Guid), entries As IEnumerable(Of AbsenceEntry), startDay As Date, endDay As Date) As Dictionary(Of Guid, Saldo)
            ' One entry per id. An id with no entries gets zero sums, and a duplicate id makes
            ' ToDictionary throw.
            Return employmentUIDs.ToDictionary(Function(id) id, Function(id)
                                                                   ' Only the date part of each day is compared, so
                                                                   ' times of day cannot move an entry across startDay
                                                                   ' or endDay.
                                                                   Dim before = entries.Where(Function(x) x.EmploymentUID = id AndAlso x.Day.Date < startDay).ToList()
                                                                   Dim within = entries.Where(Function(x) x.EmploymentUID = id AndAlso x.Day.Date >= startDay AndAlso x.Day.Date <= endDay).ToList()
                                                                   Return New Saldo With {.BeschäftigungUID = id,
                                                                                          .StundenStart = before.Sum(Function(x) x.Hours),
                                                                                          .TageStart = before.Sum(Function(x) x.Days),
                                                                                          .StundenDelta = within.Sum(Function(x) x.Hours),
                                                                                          .TageDelta = within.Sum(Function(x) x.Days),
                                                                                          .ZeitraumVon = startDay,
                                                                                          .ZeitraumBis = endDay}
                                                               End Function)
        End Function

        ''' <summary>
        ''' Worked, absent and equalized time less the required time.
        ''' </summary>
        Private Shared Function GetBalance(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As List(Of AbsenceEntry)
            ' Each source reads the account periods again, and the required time is negated so the
            ' four lists can simply be summed.
            Return GetWorktimes(dbContext, employmentUIDs, startDay, endDay, ZeitenStatusEinsatz.Genehmigt).
                Concat(GetFehlzeiten(dbContext, employmentUIDs, startDay, endDay)).
                Concat(GetEqualizations(dbContext, employmentUIDs, startDay, endDay)).
                Concat(GetSollZeiten(dbContext, employmentUIDs, startDay, endDay).Select(Function(x) New AbsenceEntry With {.EmploymentUID = x.EmploymentUID, .Day = x.Day, .Hours = -x.Hours, .Days = -x.Days})).
                ToList()
        End Function

        ''' <summary>
        ''' The account period of each employment: from ZeitkontoVon (or the earliest day) to
        ''' ZeitkontoBis (or the latest day).
        ''' </summary>
        Private Shared Function GetAccounts(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid)) As Dictionary(Of Guid, (Start As Date, [End] As Date))
            Dim ids = employmentUIDs.ToList()
            ' An employment without a row is missing from the dictionary, so InAccount drops all
            ' of its entries.
            Return dbContext.ADR_BeschäftigungenSet.Where(Function(x) ids.Contains(x.BeschäftigungUID)).
                Select(Function(x) New With {x.BeschäftigungUID, x.ZeitkontoVon, x.ZeitkontoBis}).ToList().
                ToDictionary(Function(x) x.BeschäftigungUID, Function(x) (If(x.ZeitkontoVon, Date.MinValue).Date, If(x.ZeitkontoBis, Date.MaxValue).Date))
        End Function

        ''' <summary>
        ''' Entries of the days within the account period, up to the end of the interval.
        ''' </summary>
        Private Shared Function InAccount(Of T)(accounts As Dictionary(Of Guid, (Start As Date, [End] As Date)), rows As IEnumerable(Of T), employment As Func(Of T, Guid), day As Func(Of T, Date), startDay As Date, endDay As Date,
                                                hours As Func(Of T, Double), days As Func(Of T, Double)) As List(Of AbsenceEntry)
            ' TryGetValue fills this variable anew for each row before the same predicate compares
            ' against it.
            Dim account As (Start As Date, [End] As Date) = Nothing
            ' There is no lower bound from startDay. Earlier entries within the account period are
            ' kept so that callers can sum a starting balance.
            Return rows.Where(Function(x) accounts.TryGetValue(employment(x), account) AndAlso day(x).Date >= account.Start AndAlso day(x).Date <= account.End AndAlso day(x).Date <= endDay.Date).
                Select(Function(x) New AbsenceEntry With {.EmploymentUID = employment(x), .Day = day(x).Date, .Hours = hours(x), .Days = days(x),
                                                          .AccountStart = accounts(employment(x)).Start, .AccountEnd = accounts(employment(x)).End,
                                                          .TimespanStart = startDay, .TimespanEnd = endDay}).ToList()
        End Function

        ''' <summary>
        ''' The worked hours of the worktimes in the state (rounded hours less breaks, without
        ''' corrections, cancelled times and break rows), one day for each day worked.
        ''' </summary>
        Private Shared Function GetWorktimes(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date, state As ZeitenStatusEinsatz) As List(Of AbsenceEntry)
            ' Corrections, cancelled rows and break rows are excluded. Each row counts its rounded
            ' hours less its break duration.
            Dim ids = employmentUIDs.ToList()
            Dim status = CInt(state)
            Dim times = dbContext.ADR_ZeitenSet.WithoutCorrections().
                Where(Function(x) ids.Contains(x.BeschäftigungUID) AndAlso x.Status = status AndAlso Not x.Storno AndAlso Not x.Pause AndAlso x.Buchungsdatum <= endDay).
                Select(Function(x) New With {x.BeschäftigungUID, x.Buchungsdatum, .Hours = x.GerundetStd - x.Pausendauer}).ToList().
                GroupBy(Function(x) New With {Key x.BeschäftigungUID, Key .Day = x.Buchungsdatum.Date}).
                Select(Function(g) New With {g.Key.BeschäftigungUID, g.Key.Day, .Hours = g.Sum(Function(x) x.Hours)})
            Return InAccount(GetAccounts(dbContext, ids), times, Function(x) x.BeschäftigungUID, Function(x) x.Day, startDay, endDay, Function(x) x.Hours, Function(x) 1.0)
        End Function

        ''' <summary>
        ''' Each day of the approved absences, counted with the absence default (FehlVorgabe) of the
        ''' employment's required time on that day.
        ''' </summary>
        Private Shared Function GetFehlzeiten(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As List(Of AbsenceEntry)
            Dim ids = employmentUIDs.ToList()
            ' Only approved absences count, and only those starting no later than endDay.
            Dim approved = CInt(FehlzeitenStatus.Genehmigt)
            Dim absences = dbContext.ADR_FehlzeitenSet.Where(Function(x) ids.Contains(x.BeschäftigungUID) AndAlso x.Status = approved AndAlso x.StartDatum <= endDay).
                Select(Function(x) New With {x.BeschäftigungUID, x.StartDatum, x.EndeDatum}).ToList()
            ' At most one required-time row per employment and date is expected here, because
            ' ToDictionary throws on a duplicate key.
            Dim defaults = dbContext.ADR_SollzeitenSet.Where(Function(x) ids.Contains(x.BeschäftigungUID) AndAlso x.Datum <= endDay).
                Select(Function(x) New With {x.BeschäftigungUID, x.Datum, x.FehlVorgabeStunden, x.FehlVorgabeTage}).ToList().
                ToDictionary(Function(x) (x.BeschäftigungUID, x.Datum.Date))
            ' Each absence is expanded into each of its days, both ends included, so an absence
            ' ending two days after its start gives 3 days. Distinct counts a day covered by
            ' overlapping absences only once.
            Dim days = absences.SelectMany(Function(a) Enumerable.Range(0, CInt((a.EndeDatum.Date - a.StartDatum.Date).TotalDays) + 1).
                                                       Select(Function(i) (Employment:=a.BeschäftigungUID, Day:=a.StartDatum.Date.AddDays(i)))).Distinct()
            ' An absent day without a required-time row counts 0 hours and 0 days.
            Return InAccount(GetAccounts(dbContext, ids), days, Function(x) x.Employment, Function(x) x.Day, startDay, endDay,
                             Function(x) If(defaults.ContainsKey(x), defaults(x).FehlVorgabeStunden, 0.0),
                             Function(x) If(defaults.ContainsKey(x), defaults(x).FehlVorgabeTage, 0.0))
        End Function

        ''' <summary>
        ''' The required hours and days of each day.
        ''' </summary>
        Private Shared Function GetSollZeiten(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As List(Of RequiredEntry)
            Dim ids = employmentUIDs.ToList()
            Dim required = dbContext.ADR_SollzeitenSet.Where(Function(x) ids.Contains(x.BeschäftigungUID) AndAlso x.Datum <= endDay).ToList()
            ' The rows are filtered through InAccount like the other sources, then copied into
            ' RequiredEntry so callers can tell required time apart from absences.
            Return InAccount(GetAccounts(dbContext, ids), required, Function(x) x.BeschäftigungUID, Function(x) x.Datum, startDay, endDay, Function(x) x.SollStunden, Function(x) x.SollTage).
                Select(Function(x) New RequiredEntry With {.EmploymentUID = x.EmploymentUID, .Day = x.Day, .Hours = x.Hours, .Days = x.Days,
                                                           .AccountStart = x.AccountStart, .AccountEnd = x.AccountEnd, .TimespanStart = x.TimespanStart, .TimespanEnd = x.TimespanEnd}).ToList()
        End Function

        ''' <summary>
        ''' The hours and days booked onto the accounts as equalizations.
        ''' </summary>
        Private Shared Function GetEqualizations(dbContext As Entities, employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As List(Of AbsenceEntry)
            Dim ids = employmentUIDs.ToList()
            Dim equalizations = dbContext.ADR_ZeitkontoAusgleicheSet.Where(Function(x) ids.Contains(x.BeschäftigungUID) AndAlso x.Datum <= endDay).ToList()
            ' Equalizations keep their sign as stored. Positive hours raise the balance and
            ' negative ones lower it.
            Return InAccount(GetAccounts(dbContext, ids), equalizations, Function(x) x.BeschäftigungUID, Function(x) x.Datum, startDay, endDay, Function(x) x.Stunden, Function(x) x.Tage)
        End Function

    End Class

End Namespace
