' Returns settlement times between a start and an end date, filtered by the bIds and dIds Guid
' lists.
Imports Models.Settlements

Namespace SettlementsTimesRepository

    Public Interface ISettlementsTimesRepository

        Function GetSettlementTimes(ByVal startDate As Date, ByVal endDate As Date, ByVal bIds As IEnumerable(Of Guid), ByVal dIds As IEnumerable(Of Guid)) As List(Of SettlementTime)

    End Interface

End Namespace
