' Contract for listing repeat dates between two dates, plus a can-calculate check.
Namespace Repeatings

    Public Interface IRepeatDateCalculator
        Function CanCalculate() As Boolean
        Function GetDates(startDate As Date, endDate As Date) As List(Of Date)
    End Interface

End Namespace
