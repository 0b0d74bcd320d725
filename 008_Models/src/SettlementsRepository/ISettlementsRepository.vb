' Calculation contract. Calculate works over businesses, departments and a date range.
' CalculateTime turns one SettlementTime into results, using settlement models, two holiday date
' lists and a Workway.
Imports Models.Settlements

Namespace SettlementsRepository

    Public Interface ISettlementsRepository

        Function Calculate(ByVal businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), startDate As Date, endDate As Date) As CalculationResult

        Function CalculateTime(ByVal time As SettlementTime, ByVal models As IEnumerable(Of SettlementModel), ByVal holidays1 As IEnumerable(Of DateTime), ByVal holidays2 As IEnumerable(Of DateTime), ByVal commute As Workway) As List(Of SettlementResult)

    End Interface

End Namespace
