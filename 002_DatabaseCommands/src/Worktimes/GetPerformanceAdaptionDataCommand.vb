' Builds per-employment calculation data for adapting performances to sales within a date
' interval. GetCalculationData opens one context, loads worktimes together with the set of their
' employment ids, loads those employments and then adds each worktime's performance count, sales
' and worked hours onto its employment. The other helpers fill individual worktimes: performance
' rows keyed by time id, gross sales matched through stock and waiter assignments, and holiday
' colours by business and booking day. Every helper that takes a context expects its connection to
' be already open.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.Worktimes
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Worktimes.SalesToPerformances
Imports Worktime = ViewModels.Worktimes.SalesToPerformances.Worktime
Imports HumanResourcesEnums

Namespace Worktimes
    Partial Public Class GetPerformanceAdaptionDataCommand
        Implements ViewModels.Worktimes.SalesToPerformances.IGetPerformanceAdoptionDataCommand

        ''' <summary>
        ''' Called once for each GetCalculationData request, so every request gets a fresh context
        ''' that the Using block disposes.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Public Sub New(ByVal contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If (contextFactory Is Nothing) Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

        Public Function GetCalculationData(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal intervalStart As Date, ByVal intervalEnd As Date) As IList(Of Employment) Implements ViewModels.Worktimes.SalesToPerformances.IGetPerformanceAdoptionDataCommand.GetCalculationData
            ' Null or empty business or department filters return an empty array without touching
            ' the database, because either filter would match nothing.
            If businesses Is Nothing OrElse businesses.Count() = 0 OrElse departments Is Nothing OrElse departments.Count() = 0 Then Return New Employment() {}

            Using context = _contextFactory()
                ' Once the connection is opened explicitly, Entity Framework leaves it open for
                ' all the queries below until the context is disposed, rather than opening and
                ' closing it for each query.
                context.Database.Connection.Open()

                Dim worktimesResponse As Tuple(Of IList(Of Worktime), HashSet(Of Guid))
                Dim calculationResultEmployments As IList(Of Employment)

                ' Item1 holds the worktimes and Item2 the distinct employment ids they refer to,
                ' which limits the employments loaded next.
                worktimesResponse = GetWorktimes(context, businesses, departments, intervalStart, intervalEnd)
                calculationResultEmployments = GetEmployments(context, worktimesResponse.Item2)
                ' Must run after GetEmployments, since it looks up each worktime's employment by
                ' id in that list.
                SetEmploymentTimes(worktimesResponse.Item1, calculationResultEmployments)

                Return calculationResultEmployments
            End Using
        End Function


        ''' <summary>
        ''' HINWEIS: context.Database.Connection.Open() muss aufgerufen werden. Erst der datareader konsumiert wird, wir der context geschlossen
        ''' </summary>
        ''' <param name="context"></param>
        ''' <param name="timeIds"></param>
        ''' <param name="timesById"></param>
        ''' <remarks></remarks>
        Private Sub SetTimePerformances(ByVal context As Entities, ByVal timeIds As IEnumerable(Of Guid), ByVal timesById As Dictionary(Of Guid, Worktime))
            ' Loaded in one query for all time ids and joined with the type table, so each
            ' performance carries its type name and sort id.
            Dim timePerformances As IList(Of WorktimePerformance)

            timePerformances = (From perf In context.ADR_Zeiten_LeistungenSet
                                     Join type In context.TypenSet On perf.LeistungstypUID Equals type.TypUID
                                     Where timeIds.Contains(perf.ZeitUID)
                                     Select New WorktimePerformance() With {.Amount = perf.Anzahl,
                                            .Factor = perf.Faktor,
                                            .Id = perf.LeistungUID,
                                            .Note = perf.Notiz,
                                            .TimeId = perf.ZeitUID,
                                            .TypeId = perf.LeistungstypUID,
                                            .TypeName = type.Bezeichnung,
                                            .TypeSortId = type.SortId}).ToList()

            For Each performance In timePerformances
                ' Every time id passed in must be a key of timesById, or the lookup throws.
                timesById(performance.TimeId).Performances.Add(performance)
            Next
        End Sub
#Region "A. Sales"
        ' Only Waiters - Sales Module
        ''' <summary>
        ''' HINWEIS: context.Database.Connection.Open() muss aufgerufen werden. Erst der datareader konsumiert wird, wir der context geschlossen
        ''' </summary>
        ''' <param name="context"></param>
        ''' <param name="businessIds"></param>
        ''' <param name="times"></param>
        ''' <param name="intervalStart"></param>
        ''' <param name="intervalEnd"></param>
        ''' <remarks></remarks>
        Private Sub SetTimeSales(ByVal context As Entities, ByVal businessIds As IEnumerable(Of Guid), ByVal times As IList(Of Worktime), ByVal intervalStart As Date, ByVal intervalEnd As Date)
            ' Maps each business to its stock ids; only those stocks are searched for waiters and
            ' sales.
            Dim stocks As Dictionary(Of Guid, HashSet(Of Integer)) = GetStocks(context, businessIds)
            ' Flattens all businesses' stocks into one distinct list, so a stock shared by two
            ' businesses is queried once.
            Dim stockIds As IEnumerable(Of Integer) = stocks.SelectMany(Function(x) x.Value).Distinct()
            Dim waiters As List(Of WaiterInfo) = GetWaiters(context, stockIds, intervalStart, intervalEnd)
            Dim sales As List(Of SaleInfo) = GetSales(context, stockIds, intervalStart, intervalEnd)

            For Each time In times
                AssignWorktimeSales(time, sales, waiters, stocks)
            Next
        End Sub

        Private Function GetStocks(ByVal context As Entities, ByVal businessIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, HashSet(Of Integer))

            ' AsEnumerable moves the grouping below into memory, after the database has filtered
            ' the rows by business.
            Dim assignments = (From stock In context.FST_UmsatzbeständeSet
                               Where businessIds.Contains(stock.BetriebUID)
                               Select stock.BestandId, stock.BetriebUID).AsEnumerable()

            ' Duplicate stock ids within one business are removed by Distinct and by the HashSet.
            Return (From stock In assignments
                          Group By stock.BetriebUID Into Group).ToDictionary(Function(x) x.BetriebUID, Function(x) New HashSet(Of Integer)(x.Group.Select(Function(y) y.BestandId).Distinct()))
        End Function

        Private Function GetWaiters(ByVal context As Entities, ByVal stocks As IEnumerable(Of Integer), ByVal intervalStart As Date, ByVal intervalEnd As Date) As List(Of WaiterInfo)

            ' Keeps assignments whose validity overlaps the interval. With an interval of 1 to 31
            ' March, an assignment from 15 February to 3 March is kept, one starting 1 April is
            ' not, and one with no end date is kept if it starts by 31 March.
            Return (From x In context.FST_BedienerZuordnungenSet
                          Where stocks.Contains(x.BestandId) AndAlso
                              x.GültigAb <= intervalEnd AndAlso (x.GültigBis Is Nothing OrElse x.GültigBis >= intervalStart)
                         Select New WaiterInfo() With {
                             .EmploymentId = x.BeschäftigungUID,
                             .StockId = x.BestandId,
                             .ValidFrom = x.GültigAb,
                             .ValidTo = x.GültigBis,
                             .WaiterId = x.BedienerId
                         }).ToList()
        End Function

        Private Function GetSales(ByVal context As Entities, ByVal stocks As IEnumerable(Of Integer), ByVal intervalStart As Date, ByVal intervalEnd As Date) As List(Of SaleInfo)

            Dim result As New List(Of SaleInfo)()

            ' Runs one query per stock id and appends the results in order.
            For Each stock In stocks
                ' Only sales with a booking date inside the interval, not flagged Storniert and
                ' with a waiter id are taken, so WaiterId can safely read BedienerId.Value.
                result.AddRange((From sale In context.ZeitraumUmsätzeSet
                                 Where sale.BestandId = stock AndAlso
                                       sale.Buchungsdatum >= intervalStart AndAlso
                                       sale.Buchungsdatum <= intervalEnd AndAlso
                                       Not sale.Storniert AndAlso
                                       sale.BedienerId IsNot Nothing
                                 Select New SaleInfo() With {
                                                     .BruttoSales = sale.BruttoBetrag,
                                                     .StockId = sale.BestandId,
                                                     .Timestamp = sale.Zeitpunkt,
                                                     .WaiterId = sale.BedienerId.Value
                                    }).ToList()
               )
            Next

            Return result
        End Function

        Private Sub AssignWorktimeSales(ByVal time As Worktime, ByVal sales As List(Of SaleInfo), ByVal allWaiters As List(Of WaiterInfo), businessStockAssignments As Dictionary(Of Guid, HashSet(Of Integer)))
            Dim stocks As HashSet(Of Integer)
            Dim timeWaiters As List(Of WaiterInfo)
            Dim grossSales As Double

            'By BusinessId

            If Not businessStockAssignments.ContainsKey(time.BusinessId) Then Exit Sub
            ' A worktime whose business has no stocks keeps its Sales unchanged.
            stocks = businessStockAssignments(time.BusinessId)
            timeWaiters = GetWaiterAssignmentsForWorktime(time, allWaiters, stocks)
            ' With no matching waiter assignment Sales is likewise left unchanged instead of being
            ' set to zero.
            If timeWaiters.Count = 0 Then Exit Sub

            grossSales = 0
            For Each waiter In timeWaiters
                For Each sale In sales
                    ' A sale counts for an assignment only if stock and waiter match and it lies
                    ' inside the assignment's validity (open-ended when ValidTo is Nothing) and
                    ' inside the worktime, bounds inclusive. For a worktime from 10:00 to 14:00,
                    ' sales at 10:00 and 14:00 count and one at 14:01 does not.
                    If sale.StockId <> waiter.StockId OrElse sale.WaiterId <> waiter.WaiterId OrElse sale.Timestamp < waiter.ValidFrom Then Continue For
                    If waiter.ValidTo IsNot Nothing AndAlso waiter.ValidTo < sale.Timestamp Then Continue For
                    If sale.Timestamp >= time.WorkStart AndAlso sale.Timestamp <= time.WorkEnd Then grossSales += sale.BruttoSales
                Next
            Next
            ' The decimal amounts were summed as Double. Math.Round to two digits uses
            ' midpoint-to-even rounding by default.
            time.Sales = Math.Round(grossSales, 2)
        End Sub

        ''' <summary>
        ''' Selects the employment's assignments on the business's stocks whose validity overlaps
        ''' the worktime. An assignment from 12:00 overlaps a 10:00 to 14:00 worktime, and one
        ''' ending at 09:59 does not.
        ''' </summary>
        Private Function GetWaiterAssignmentsForWorktime(ByVal time As Worktime, ByVal waiters As List(Of WaiterInfo), ByVal stocks As HashSet(Of Integer)) As List(Of WaiterInfo)
            Return waiters.Where(
                Function(x)
                    If x.EmploymentId <> time.EmploymentId OrElse Not stocks.Contains(x.StockId) Then Return False
                    If x.ValidFrom > time.WorkEnd Then Return False
                    If x.ValidTo Is Nothing OrElse x.ValidTo >= time.WorkStart Then Return True
                    Return False
                End Function
            ).ToList()
        End Function
        ''' <summary>
        ''' Maps a waiter number on one stock to an employment for a validity range; ValidTo Nothing
        ''' means open-ended.
        ''' </summary>
        Private Class WaiterInfo

            Public Property EmploymentId As Guid
            Public Property StockId As Integer
            Public Property WaiterId As Integer
            Public Property ValidFrom As Date
            Public Property ValidTo As Date?

        End Class
        ''' <summary>
        ''' One sale row reduced to the fields needed to match it to a waiter assignment and a
        ''' worktime.
        ''' </summary>
        Public Class SaleInfo

            Public Property BruttoSales As Decimal
            Public Property StockId As Integer
            Public Property Timestamp As Date
            Public Property WaiterId As Integer

        End Class

#End Region


        Private Sub SetTimeHolidayInfo(ByVal context As Entities, ByVal businessIds As HashSet(Of Guid), ByVal times As List(Of Worktime), ByVal intervalStart As Date, ByVal intervalEnd As Date)

            ' Holidays are loaded once for all given businesses within the interval and then
            ' matched to worktimes in memory.
            Dim holidayInfos = (From ass In context.FST_FeiertageZuordnungenSet
                                Join holiday In context.FST_FeiertageSet On ass.FeiertagUID Equals holiday.FeiertagUID
                                Where businessIds.Contains(ass.BetriebUID) AndAlso holiday.Datum >= intervalStart AndAlso holiday.Datum <= intervalEnd
                                Select ass.BetriebUID, holiday.Datum, holiday.Farbe).ToList()

            For Each time In times
                ' Needs an exact date match with BookingDay, so a time part on either side
                ' prevents a match. If several holidays fall on one day, the first one's colour is
                ' used.
                Dim holidayInfo = holidayInfos.FirstOrDefault(Function(x) x.BetriebUID = time.BusinessId AndAlso x.Datum = time.BookingDay)
                If holidayInfo IsNot Nothing Then time.HolidayColor = holidayInfo.Farbe
            Next
        End Sub

        Private Function GetEmployments(ByVal context As Entities, ByVal employmentIds As IEnumerable(Of Guid)) As IList(Of Employment)
            ' The inner join drops any employment whose employee row is missing.
            Return (From employment In context.ADR_BeschäftigungenSet
                    Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                    Where employmentIds.Contains(employment.BeschäftigungUID)
                    Select New Employment() With {.Category = employment.Mitarbeiterkategorie,
                                                  .Id = employment.BeschäftigungUID,
                                                  .Image = employee.ADR_Fotos.FotoKlein,
                                                  .Nickname = employee.Rufname,
                                 .StaffId = employee.Suchcode}
                        ).ToList()
        End Function

        Private Sub SetEmploymentTimes(ByVal worktimes As IList(Of Worktime), ByVal employments As IList(Of Employment))
            Dim employmentsById As Dictionary(Of Guid, Employment)

            ' Indexes employments by id so each worktime is added in constant time. A duplicate id
            ' would make ToDictionary throw.
            employmentsById = employments.ToDictionary(Function(x) x.Id, Function(x) x)
            For Each time In worktimes
                ' Totals accumulate onto whatever values the employment already holds, and
                ' Performances adds the number of performance entries, not their amounts.
                With employmentsById.Item(time.EmploymentId)
                    .Performances += time.Performances.Count
                    .Sales += time.Sales
                    .WorkedHours += time.WorkedHours
                    .Worktimes.Add(time)
                End With
            Next
        End Sub

    End Class

End Namespace
