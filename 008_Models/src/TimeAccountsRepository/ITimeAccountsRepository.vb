' Time-account balances for a set of employments over a day range: worktime, required, absence and
' balance Saldo maps keyed by Guid. It also gives monthly summaries for a year up to a deadline,
' and per-day saldos.
Imports Models.TimeAccounts

Namespace TimeAccountsRepository
Public Interface ITimeAccountsRepository

    ''' <summary>
    ''' Only this saldo also filters by a ZeitenStatusEinsatz state. Its Date parameters are the
    ''' same System.DateTime type that the other methods take.
    ''' </summary>
    Function GetWorktimeSaldo(ByVal employmentUIDs As IEnumerable(Of Guid),
                                           ByVal startDay As Date,
                                           ByVal endDay As Date,
                                           ByVal state As HumanResourcesEnums.ZeitenStatusEinsatz) As Dictionary(Of Guid, Saldo)

    Function GetRequiredSaldo(ByVal employmentUIDs As IEnumerable(Of Guid), ByVal startDay As DateTime, ByVal endDay As DateTime) As Dictionary(Of Guid, Saldo)

    Function GetAbsenceSaldo(ByVal employmentUIDs As IEnumerable(Of Guid), ByVal startDay As DateTime, ByVal endDay As DateTime) As Dictionary(Of Guid, Saldo)

    Function GetBalanceSaldo(ByVal employmentUIDs As IEnumerable(Of Guid), ByVal startDay As DateTime, ByVal endDay As DateTime) As Dictionary(Of Guid, Saldo)

    Function GetMonthlySummaries(ByVal year As Integer, ByVal deadline As Date, employments As IEnumerable(Of Guid)) As IEnumerable(Of MonthSummary)

    Function GetSaldos(ByVal employmentIds As IEnumerable(Of Guid), day As Date) As IList(Of EmploymentDaySaldo)

End Interface
End Namespace
