Imports Lorvator.DataModels.HumanResources
Imports Worktime = ViewModels.Worktimes.SalesToPerformances.Worktime

Namespace Worktimes
    Partial Public Class GetPerformanceAdaptionDataCommand

        ''' <summary>
        ''' The finished worktimes (no breaks, no cancelled rows) booked in the interval at the
        ''' workplaces of the given businesses and departments, with their performances, sales and
        ''' holiday color, and the ids of their employments.
        ''' </summary>
        Private Function GetWorktimes(ByVal context As Entities, ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal intervalStart As Date, ByVal intervalEnd As Date) As Tuple(Of IList(Of Worktime), HashSet(Of Guid))
            ' The set drops duplicate businesses and is passed on to the sales and holiday steps
            ' below.
            Dim businessIds As New HashSet(Of Guid)(businesses)
            Dim businessList = businessIds.ToList()
            ' Departments are not deduplicated; the query only tests whether an id is present, so
            ' duplicates change nothing.
            Dim departmentList = departments.ToList()

            ' Both joins need a matching workplace and activity, so a time without either has no
            ' partner and drops out. Both interval bounds are inclusive. Rounded start and end
            ' must be set, because their values fill WorkStart and WorkEnd.
            Dim times = (From time In context.ADR_ZeitenSet
                         Join workplace In context.FST_ArbeitsplätzeSet On time.ArbeitsplatzUID.Value Equals workplace.ArbeitsplatzUID
                         Join activity In context.FST_TätigkeitenSet On time.TätigkeitUID.Value Equals activity.TätigkeitUID
                         Where businessList.Contains(workplace.BetriebUID) AndAlso departmentList.Contains(workplace.AbteilungUID) AndAlso
                               time.Buchungsdatum >= intervalStart AndAlso time.Buchungsdatum <= intervalEnd AndAlso
                               Not time.Storno AndAlso Not time.Pause AndAlso
                               time.GerundetVon IsNot Nothing AndAlso time.GerundetBis IsNot Nothing
                         Select New Worktime With {
                             .Id = time.ZeitUID,
                             .BusinessId = workplace.BetriebUID,
                             .EmploymentId = time.BeschäftigungUID,
                             .ActivityColor = activity.Farbe,
                             .ActivityName = activity.Bezeichnung,
                             .BookingDay = time.Buchungsdatum,
                             .Break = time.Pausendauer,
                             .WorkedHours = time.GerundetStd,
                             .WorkStart = time.GerundetVon.Value,
                             .WorkEnd = time.GerundetBis.Value,
                             .WorkplaceColor = workplace.Farbe,
                             .WorkplaceName = workplace.Bezeichnung}).ToList()

            ' Keys the loaded rows by time id so that performances can be attached to their time.
            ' ToDictionary throws if two rows share an Id.
            Dim timesById = times.ToDictionary(Function(x) x.Id)
            ' The setters run on the materialized rows after the query, so each gets the full set
            ' of loaded times together with the same businesses and interval used above.
            SetTimePerformances(context, timesById.Keys.ToList(), timesById)
            SetTimeSales(context, businessIds, times, intervalStart, intervalEnd)
            SetTimeHolidayInfo(context, businessIds, times, intervalStart, intervalEnd)

            ' Employment ids come from the returned rows only. An interval without matching times
            ' yields an empty list and an empty set.
            Return Tuple.Create(Of IList(Of Worktime), HashSet(Of Guid))(times, New HashSet(Of Guid)(times.Select(Function(x) x.EmploymentId)))
        End Function

    End Class
End Namespace
