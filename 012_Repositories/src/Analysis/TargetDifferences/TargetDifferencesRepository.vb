' Builds a day-by-day, business-by-business comparison of planned, budgeted, sold and worked
' figures for a date range. The public GetData opens one read-only context. It loads four flat
' lists (forecasts, plans, sales and booked hours), each filtered to the range and the requested
' businesses. The private GetData overload then walks every day and every business, summing the
' matching in-memory rows into one TargetDifferenceData each. No further queries run during that
' aggregation apart from the single business-name lookup.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Analysis.TargetDifference

Namespace Analysis.TargetDifferences
Public Class TargetDifferencesRepository
    Implements ITargetDifferenceRepository

    ''' <summary>
    ''' Invoked once per GetData call, so each call works on its own context, which the Using block
    ''' disposes.
    ''' </summary>
    Private _contextFactory As System.Func(Of Entities)

    Public Sub New(ByVal contextFactory As Func(Of Entities))
        ' Fails at construction so a missing factory cannot surface later as a
        ' NullReferenceException inside GetData.
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    Public Function GetData(intervalStart As Date, intervalEnd As Date, businesses As IEnumerable(Of Guid)) As IList(Of TargetDifferenceData) Implements ITargetDifferenceRepository.GetData
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' Opening the connection explicitly keeps one connection open for the four loads and
            ' the name lookup, instead of Entity Framework opening and closing it around each
            ' query.
            context.Database.Connection.Open()

            Dim forecastData = GetForecastValues(context, intervalStart, intervalEnd, businesses)
            Dim planData = GetPlans(context, intervalStart, intervalEnd, businesses)
            Dim salesData = GetSales(context, intervalStart, intervalEnd, businesses)
            Dim hourData = GetHours(context, intervalStart, intervalEnd, businesses)

            ' The businesses sequence is enumerated again by every load and by the loop, so it
            ' must yield the same ids each time.
            Return GetData(context, intervalStart, intervalEnd, businesses, forecastData, planData, salesData, hourData)
        End Using
    End Function

    Private Function GetData(context As Entities, startOfInterval As Date, endOfInterval As Date, businesses As IEnumerable(Of Guid), forecasts As List(Of ForecastData), plans As List(Of PlanData), sales As List(Of SalesData), hours As List(Of HourData)) As List(Of TargetDifferenceData)
        Dim result As New List(Of TargetDifferenceData)
        ' Each requested id must have a row here, or the businessNames(busId) lookup in the loop
        ' throws KeyNotFoundException.
        Dim businessNames = context.FST_BetriebeSet.Where(Function(bus) businesses.Contains(bus.BetriebUID)).Select(Function(bus) New With {bus.BetriebUID, bus.Bezeichnung}).ToDictionary(Function(x) x.BetriebUID, Function(x) x.Bezeichnung)

        ' Both ends are inclusive, and rows match only on exact Date equality, so a time part on
        ' startOfInterval carries into every currentDay. Example: 1 to 3 March with two businesses
        ' yields six rows. An empty business list, or a start after the end, yields an empty list.
        Dim currentDay = startOfInterval
        While currentDay <= endOfInterval
            For Each busId As Guid In businesses
                ' Forecast, plan and hour rows may be several per day, one per workplace, and are
                ' summed. A day with no rows reports 0 rather than being skipped.
                Dim dailyForecasts = forecasts.Where(Function(x) x.Day = currentDay AndAlso x.BusinessId = busId)
                Dim dailyPlans = plans.Where(Function(x) x.Day = currentDay AndAlso x.BusinessId = busId)
                ' GetSales already groups to one total per business and day, so the first match is
                ' the whole day.
                Dim dailySales = sales.FirstOrDefault(Function(x) x.Day = currentDay AndAlso x.BusinessId = busId)
                Dim dailyHours = hours.Where(Function(x) x.Day = currentDay AndAlso x.BusinessId = busId)

                ' Each figure is rounded to two decimals with Math.Round's default
                ' midpoint-to-even rule. Example: plan rows of 7.5 and 4 hours give PlanHours
                ' 11.5.
                result.Add(New TargetDifferenceData With {
                                        .BusinessId = busId,
                                        .Day = currentDay,
                                        .PlanHours = Math.Round(If(dailyPlans.Count <= 0, 0, dailyPlans.Sum(Function(x) x.Hours)), 2),
                                        .PlanSales = Math.Round(If(dailyForecasts.Count <= 0, 0, dailyForecasts.Sum(Function(x) x.PlannedSales)), 2),
                                        .BudgetHours = Math.Round(If(dailyForecasts.Count <= 0, 0, dailyForecasts.Sum(Function(x) x.PlannedHours)), 2),
                                        .Sales = Math.Round(If(dailySales IsNot Nothing, dailySales.Sales, 0), 2),
                                        .RealHours = Math.Round(If(dailyHours.Count <= 0, 0, dailyHours.Sum(Function(x) x.Hours)), 2),
                                        .BusinessName = businessNames(busId)
                                        })
            Next
            currentDay = currentDay.AddDays(1)
        End While

        Return result
    End Function

    Private Function GetForecastValues(context As Entities, startOfInterval As Date, endOfInterval As Date, businesses As IEnumerable(Of Guid)) As List(Of ForecastData)
        ' The business is taken from the joined workplace. Missing budget or planned values count
        ' as 0, so they still add nothing to the daily sums.
        Return (From x In context.UmsatzVorcastsSet
                Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                Where x.Datum >= startOfInterval AndAlso x.Datum <= endOfInterval AndAlso businesses.Contains(x.FST_Arbeitsplätze.BetriebUID)
                Select New ForecastData() With {
                    .Day = x.Datum,
                    .PlannedHours = If(x.BudgetProStunde, 0),
                    .PlannedSales = If(x.Geplant, 0),
                    .BusinessId = workplace.BetriebUID,
                    .DepartmentId = workplace.AbteilungUID
            }).ToList
    End Function

    Private Function GetPlans(context As Entities, startOfInterval As Date, endOfInterval As Date, businesses As IEnumerable(Of Guid)) As List(Of PlanData)
        ' Net planned hours are booked hours minus break, with nulls as 0. Example: Stunden 8 and
        ' Pause 0.5 give 7.5.
        Return (From x In context.PläneSet
                Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                Where x.Buchungsdatum >= startOfInterval AndAlso x.Buchungsdatum <= endOfInterval AndAlso businesses.Contains(x.FST_Arbeitsplätze.BetriebUID)
                Select New PlanData() With {
                    .Day = x.Buchungsdatum,
                    .Hours = (If(x.Stunden, 0) - If(x.Pause, 0)),
                    .BusinessId = workplace.BetriebUID,
                    .DepartmentId = workplace.AbteilungUID
            }).ToList
    End Function

    ''' <summary>
    ''' Sales are linked to businesses through active matchings, not workplaces, so this runs two
    ''' queries per business.
    ''' </summary>
    Private Function GetSales(context As Entities, startofInterval As Date, endOfInterval As Date, businesses As IEnumerable(Of Guid)) As List(Of SalesData)
        Dim result As New List(Of SalesData)

        For Each busID As Guid In businesses
            ' Materialising the ids lets the next query translate Contains into a fixed list of
            ' values.
            Dim matchings = (From x In context.ZeitraumUmsätzeMatchingSet
                            Where x.BetriebUID = busID AndAlso x.Aktiv
                            Select x.MatchingUID).ToList
            ' Sums BruttoUmsatz across all of the business's active matchings per date. The query
            ' is deferred until the ToList below.
            Dim dailySales = From x In context.TagesumsatzsummenSet
                             Where x.Datum >= startofInterval AndAlso x.Datum <= endOfInterval AndAlso matchings.Contains(x.MatchingUID)
                             Group By x.Datum Into SalesSum = Sum(x.BruttoUmsatz)

            Dim businessSales = (From x In dailySales
                                 Select New SalesData With {
                                     .BusinessId = busID,
                                     .Day = x.Datum,
                                     .Sales = CDbl(x.SalesSum)
                                 }).ToList

            ' Each business contributes at most one row per date, which is what lets the
            ' aggregation use FirstOrDefault.
            result.AddRange(businessSales)
        Next

        Return result
    End Function

    Private Function GetHours(context As Entities, startOfInterval As Date, endOfInterval As Date, businesses As IEnumerable(Of Guid)) As List(Of HourData)
        ' Cancelled (Storno) rows are dropped. Only rows whose ParentUID equals their own ZeitUID
        ' are kept. Hours are rounded hours minus break duration.
        Return (From x In context.ADR_ZeitenSet.WithoutCorrections
                Join workplace In context.FST_ArbeitsplätzeSet On x.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                Where businesses.Contains(x.FST_Arbeitsplätze.BetriebUID) AndAlso
                      Not x.Storno AndAlso
                      x.Buchungsdatum >= startOfInterval AndAlso x.Buchungsdatum <= endOfInterval AndAlso
                      (x.ParentUID = x.ZeitUID)
                Select New HourData() With {
                              .BusinessId = workplace.BetriebUID,
                              .Day = x.Buchungsdatum,
                              .Hours = x.GerundetStd - x.Pausendauer
                              }).ToList
    End Function

    ''' <summary>
    ''' The flat row types hold one value per workplace row, or per day for sales, before the
    ''' per-day summation.
    ''' </summary>
    Private Class ForecastData
        Public Property Day As Date
        Public Property PlannedHours As Double
        Public Property PlannedSales As Double
        Public Property BusinessId As Guid
        Public Property DepartmentId As Guid
    End Class

    Private Class PlanData
        Public Property Day As Date
        Public Property Hours As Double
        Public Property BusinessId As Guid
        Public Property DepartmentId As Guid
    End Class

    Private Class SalesData
        Public Property Day As Date
        Public Property Sales As Double
        Public Property BusinessId As Guid
    End Class

    Private Class HourData
        Public Property Day As Date
        Public Property Hours As Double
        Public Property BusinessId As Guid
    End Class
End Class
End Namespace
