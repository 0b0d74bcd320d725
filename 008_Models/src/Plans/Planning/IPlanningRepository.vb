' Selects employments by a filter, then reads their day plan entries for a date interval by
' employment ids.
Namespace Plans.Planning
    Public Interface IPlanningRepository
        Function GetEmployments(filter As PlansFilterParameters) As IList(Of Employment)

        Function GetPlanEntries(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of DayPlanEntry)
    End Interface
End Namespace
