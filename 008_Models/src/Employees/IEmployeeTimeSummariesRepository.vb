' Declares time summaries for employments over date ranges at year, month and day level. Every
' method filters by ZeitenStatusEinsatz and FehlzeitenStatus lists, and the month and year
' summaries also filter by PlanStatus. Each method takes an optional getDeletedTimes flag that
' defaults to False. The two day-level methods take no plan states at all.
Imports HumanResourcesEnums

Namespace Employees
Public Interface IEmployeeTimeSummariesRepository

    ''' <summary>
    ''' Overload for many employments at once; the single-id overload below takes the same filters.
    ''' </summary>
    Function GetMonthlyTimesSummary(ByVal employments As IEnumerable(Of Guid), ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), ByVal planStates As IEnumerable(Of PlanStatus), ByVal absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of MonthlyTimesSummary)

    Function GetMonthlyTimesSummary(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), ByVal planStates As IEnumerable(Of PlanStatus), ByVal absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of MonthlyTimesSummary)

    ''' <summary>
    ''' Takes one deadline instead of an interval start and end, and returns per-day summaries.
    ''' </summary>
    Function GetMonthDayTimes(ByVal employmentId As Guid, ByVal deadline As Date, ByVal worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), ByVal absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of DayTimesSummary)

    Function GetDayTimes(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), ByVal absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of DayTimesSummary)

    ''' <summary>
    ''' The year bounds are passed as full Date values, not as year numbers.
    ''' </summary>
    Function GetYearTimesSummary(ByVal employmentId As Guid, ByVal fromYear As Date, ByVal untilYear As Date, ByVal worktimesStates As IEnumerable(Of ZeitenStatusEinsatz), ByVal planStates As IEnumerable(Of PlanStatus), ByVal absenceStates As IEnumerable(Of FehlzeitenStatus), Optional getDeletedTimes As Boolean = False) As IEnumerable(Of YearTimesSummary)

End Interface
End Namespace
