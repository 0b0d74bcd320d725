Imports Lorvator.DataModels.HumanResources

Namespace Plans
    Partial Public Class GetTargetAllocationCommand

        ''' <summary>
        ''' The targets of the business that hold on the day: valid on it, their timespan, timespan
        ''' category and group (where set) valid on it, the planned sales within their range where
        ''' they depend on sales, and the day info within its range where they depend on one.
        ''' Holidays on the day and on the next day choose the holiday and pre-holiday values.
        ''' </summary>
        Private Shared Function GetTargetAllocation(context As Entities,
                                                    business As Guid,
                                                    day As Date
                                ) As IList(Of ViewModels.Plans.Commands.DayTargetAllocation)
            Dim allocations = (From alloc In context.SollbedarfeSet
                               Where alloc.BetriebUID = business AndAlso
                                     (Not alloc.GültigVon.HasValue OrElse alloc.GültigVon <= day) AndAlso
                                     (Not alloc.GültigBis.HasValue OrElse alloc.GültigBis >= day)
                               Order By alloc.Sort).ToList
            If allocations.Count = 0 Then Return New List(Of ViewModels.Plans.Commands.DayTargetAllocation)

            Dim holidays = GetHolidaysCount(context, business, day)
            Dim holidaysBefore = GetHolidaysCount(context, business, day.AddDays(1))
            Dim spans = GetValidTimespans(context, day)
            Dim sales = GetPlannedSales(context, business, day)
            Dim infos = GetDayInfo(context, business, day)

            Return allocations.Where(Function(alloc) (Not alloc.ZeitraumUID.HasValue OrElse spans.SpanIds.Contains(alloc.ZeitraumUID.Value)) AndAlso
                                                     (Not alloc.ZeitraumKategorieUID.HasValue OrElse spans.CategoryIds.Contains(alloc.ZeitraumKategorieUID.Value)) AndAlso
                                                     (Not alloc.ZeitraumGruppeUID.HasValue OrElse spans.GroupIds.Contains(alloc.ZeitraumGruppeUID.Value)) AndAlso
                                                     (Not alloc.VonUmsatzAbhängig OrElse (alloc.AbUmsatz <= sales AndAlso alloc.BisUmsatz >= sales)) AndAlso
                                                     IsDayInfoOk(alloc, infos)) _
                              .Select(Function(alloc) GetDayTargetAllocation(alloc, day, holidaysBefore, holidays)) _
                              .ToList
        End Function

    End Class
End Namespace
