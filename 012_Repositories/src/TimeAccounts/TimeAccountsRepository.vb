' Computes time-account balances per employment from a database context. Each public method builds
' its own context from the injected factory, marks it read-only, opens the connection, runs its
' queries and disposes the context before returning. The two saldo methods share one pattern: they
' fetch rows per employment, split them into a total before the period and a total inside it, then
' join the two per employment into a Saldo keyed by employment id. GetSaldos passes a range from
' the start of the day's year to the day on to CalculateDaySaldo.
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Imports Models.TimeAccounts
Imports Models.TimeAccountsRepository

Namespace TimeAccounts

    Partial Public Class TimeAccountsRepository
        Implements ITimeAccountsRepository

        ''' <summary>
        ''' The factory is the only state the instance holds, so every call works on a fresh context
        ''' and no context outlives a call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' A null factory is rejected here rather than failing later, at the first query.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub
        ''' <summary>
        ''' Holds one day of absence for one employment, with both its account range and its
        ''' timespan range, plus that day's hours and day fraction.
        ''' </summary>
        Private Class AbsenceEntry
            Public Property EmploymentUID As Guid
            Public Property AccountStart As Date
            Public Property AccountEnd As Date
            Public Property TimespanStart As Date
            Public Property TimespanEnd As Date
            Public Property Day As Date
            Public Property Hours As Double
            Public Property Days As Double

        End Class
        ''' <summary>
        ''' Holds one day of required time, with the same shape as AbsenceEntry.
        ''' </summary>
        Private Class RequiredEntry
            Public Property EmploymentUID As Guid
            Public Property AccountStart As Date
            Public Property AccountEnd As Date
            Public Property TimespanStart As Date
            Public Property TimespanEnd As Date
            Public Property Day As Date
            Public Property Hours As Double
            Public Property Days As Double
        End Class

        ''' <summary>
        ''' StundenStart and TageStart sum all rows dated before startDay, and the deltas sum the
        ''' rows from startDay to endDay inclusive. For example, with a March period, a February row
        ''' of 8 hours and 1 day adds to StundenStart 8, while a row on 10 March of 4 hours and 0.5
        ''' days adds to StundenDelta 4 and TageDelta 0.5.
        ''' </summary>
        Public Function GetAbsenceSaldo(employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As Dictionary(Of Guid, Saldo) Implements ITimeAccountsRepository.GetAbsenceSaldo

            Dim results As Dictionary(Of Guid, Saldo)

            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()
                ' Opening the connection explicitly keeps one connection open for the queries run
                ' through this context until the Using block disposes it.
                dbContext.Database.Connection.Open()

                Dim absences = GetFehlzeiten(dbContext, employmentUIDs, startDay, endDay)

                ' The group join starts from the requested ids, so an employment with no earlier
                ' rows still gets an entry, and summing its empty group gives 0.
                Dim absencesBefore = (From emp In employmentUIDs
                                      Group Join abs In absences.Where(Function(x) x.Day.Date < startDay)
                                      On emp Equals abs.EmploymentUID
                                      Into Group
                                      Select BeschäftigungsUID = emp,
                                             StundenVorZeitraum = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Hours)),
                                             TageVorZeitraum = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Days))).ToList

                ' The comparison works on Day.Date, so any time part of a row's day is ignored
                ' against both bounds.
                Dim absencesBetween = (From emp In employmentUIDs
                                       Group Join abs In absences.Where(Function(x) x.Day.Date >= startDay And x.Day.Date <= endDay)
                                       On emp Equals abs.EmploymentUID
                                       Into Group
                                       Select New With {
                                           .BeschäftigungsUID = emp,
                                           .StundenDelta = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Hours)),
                                           .TageDelta = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Days))}).ToList

                ' The join pairs each employment's before and within totals. A repeated id in
                ' employmentUIDs produces several joined rows for that id, and ToDictionary then
                ' throws ArgumentException.
                results = (From abb In absencesBefore
                           Join abe In absencesBetween
                           On abb.BeschäftigungsUID Equals abe.BeschäftigungsUID
                           Select New Saldo With {.BeschäftigungUID = abb.BeschäftigungsUID,
                                       .StundenDelta = abe.StundenDelta,
                                       .TageDelta = abe.TageDelta,
                                       .StundenStart = abb.StundenVorZeitraum,
                                       .TageStart = abb.TageVorZeitraum,
                                       .ZeitraumVon = startDay,
                                       .ZeitraumBis = endDay}).ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)

            End Using

            Return results

        End Function

        ''' <summary>
        ''' Works the same way as GetAbsenceSaldo, but takes required-time rows from GetSollZeiten
        ''' instead of absences.
        ''' </summary>
        Public Function GetRequiredSaldo(employmentUIDs As IEnumerable(Of Guid), startDay As Date, endDay As Date) As Dictionary(Of Guid, Saldo) Implements ITimeAccountsRepository.GetRequiredSaldo

            Dim results As Dictionary(Of Guid, Saldo)

            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()
                dbContext.Database.Connection.Open()

                Dim required = GetSollZeiten(dbContext, employmentUIDs, startDay, endDay)

                Dim requiredBefore = (From emp In employmentUIDs
                                      Group Join req In required.Where(Function(x) x.Day.Date < startDay)
                                      On emp Equals req.EmploymentUID
                                      Into Group
                                      Select BeschäftigungsUID = emp,
                                             StundenVorZeitraum = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Hours)),
                                             TageVorZeitraum = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Days))).ToList

                Dim requiredBetween = (From emp In employmentUIDs
                                       Group Join req In required.Where(Function(x) x.Day.Date >= startDay AndAlso x.Day.Date <= endDay)
                                       On emp Equals req.EmploymentUID
                                       Into Group
                                       Select New With {
                                           .BeschäftigungsUID = emp,
                                           .StundenDelta = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Hours)),
                                           .TageDelta = If(Group Is Nothing, 0.0, Group.Sum(Function(x) x.Days))}).ToList

                ' Each employment in the input has exactly one row in both lists, so for distinct
                ' ids this yields one Saldo per employment.
                Dim requiredResults = (From rb In requiredBefore
                                     Join rbe In requiredBetween
                                     On rb.BeschäftigungsUID Equals rbe.BeschäftigungsUID
                                     Select New Saldo With {.BeschäftigungUID = rb.BeschäftigungsUID,
                                         .StundenDelta = rbe.StundenDelta,
                                         .TageDelta = rbe.TageDelta,
                                         .StundenStart = rb.StundenVorZeitraum,
                                         .TageStart = rb.TageVorZeitraum,
                                           .ZeitraumVon = startDay,
                                           .ZeitraumBis = endDay}).ToList

                ' As in GetAbsenceSaldo, a duplicate employment id makes this throw instead of
                ' overwriting the earlier entry.
                results = requiredResults.ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)

            End Using

            Return results

        End Function

        ''' <summary>
        ''' The returned saldos cover the calendar year up to the given day.
        ''' </summary>
        Public Function GetSaldos(employmentIds As IEnumerable(Of Guid), day As Date) As IList(Of Models.TimeAccounts.EmploymentDaySaldo) Implements ITimeAccountsRepository.GetSaldos

            ' A null or empty id set returns an empty array without creating a context.
            If employmentIds Is Nothing OrElse employmentIds.Count = 0 Then Return {}

            ' A day in August of any year gives a range from 1 January of that year through that
            ' day.
            Dim startDate As New Date(day.Date.Year, 1, 1)
            Dim endDate As Date = day

            Using dbContext As Entities = _contextFactory()
                dbContext.SetAsReadOnly()

                dbContext.Database.Connection.Open()

                ' The Return runs before the Using disposes the context, so CalculateDaySaldo must
                ' fully build its list while the connection is still open.
                Return CalculateDaySaldo(employmentIds, day, startDate, endDate, dbContext)

            End Using

        End Function

    End Class

End Namespace
