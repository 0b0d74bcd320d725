' Lists the distinct years, newest first, in which forecast, plan, work-hour or daily turnover
' records exist for the given businesses and departments. Each call invokes the injected context
' factory and disposes the context on return. All queries stay composable until the final ToList,
' so they run as one database query.
Imports System.Data.Entity
Imports Models.Analysis
Imports Lorvator.DataModels.HumanResources
Imports ExtensionMethods

Namespace Analysis
Public Class YearsWithMovingDataRepository
    Implements IYearsWithMovingDataRepository

    Private _contextFactory As Func(Of Entities)
    Public Sub New(contextFactory As Func(Of Entities))
        ' Rejecting a null factory here lets GetYearsWithData invoke it without checking.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    Public Function GetYearsWithData(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IList(Of Integer) Implements IYearsWithMovingDataRepository.GetYearsWithData
        ' A missing or empty filter returns an empty array without opening a context.
        If businesses Is Nothing OrElse businesses.Count = 0 OrElse departments Is Nothing OrElse departments.Count = 0 Then Return New Integer() {}

        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()

            ' This stays a query so it becomes a subquery in the three workplace-based year
            ' queries below.
            Dim actualWorkData = context.FST_ArbeitsplätzeSet.
                Where(Function(x) businesses.Contains(x.BetriebUID) AndAlso
                                  departments.Contains(x.AbteilungUID)).
                Select(Function(x) x.ArbeitsplatzUID)

            Dim yearsFromTurnoverForecasts = context.UmsatzVorcastsSet.
                Where(Function(x) actualWorkData.Contains(x.ArbeitsplatzUID)).
                Select(Function(x) x.Datum.Year).
                Distinct()

            Dim yearsFromPlans = context.PläneSet.
                Where(Function(x) actualWorkData.Contains(x.ArbeitsplatzUID)).
                Select(Function(x) x.Buchungsdatum.Year).
                Distinct()

            ' The workplace ID is nullable here, so rows without one are dropped before Value is
            ' read.
            Dim yearsFromWorkHours = context.ADR_ZeitenSet.
                WithoutCorrections().
                Where(Function(x) x.ArbeitsplatzUID IsNot Nothing AndAlso
                                  actualWorkData.Contains(x.ArbeitsplatzUID.Value)).
                Select(Function(x) x.Buchungsdatum.Year).
                Distinct()

            ' Matching years are filtered by business only; departments play no part.
            Dim matchings = context.ZeitraumUmsätzeMatchingSet.
                Where(Function(x) x.Aktiv AndAlso
                                  businesses.Contains(x.BetriebUID)).
                Select(Function(x) x.MatchingUID)

            Dim yearsFromMatching = context.TagesumsatzsummenSet.
                Where(Function(x) matchings.Contains(x.MatchingUID)).
                Select(Function(x) x.Datum.Year).
                Distinct()

            ' Union merges the sources, so forecasts {2021, 2023} and plans {2021} give [2023,
            ' 2021].
            Return yearsFromTurnoverForecasts.
                Union(yearsFromPlans).
                Union(yearsFromWorkHours).
                Union(yearsFromMatching).
                Distinct().
                OrderByDescending(Function(x) x).
                ToList()
        End Using
    End Function

End Class
End Namespace
