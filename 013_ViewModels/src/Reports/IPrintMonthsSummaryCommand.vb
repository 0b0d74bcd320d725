' Declares showing a months summary report over a date interval, filtered by plan states and stamp
' states and toggled by flags for deleted entries and pauses. The second overload adds an
' employment Guid, which limits the report to one employment, and otherwise keeps the same
' parameters in the same order.
Namespace Reports
Public Interface IPrintMonthsSummaryCommand

    Sub ShowReport(ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal planStates As IEnumerable(Of HumanResourcesEnums.PlanStatus), ByVal stampStates As IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz), ByVal showDeleted As Boolean, ByVal showPause As Boolean)

    Sub ShowReport(ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal planStates As IEnumerable(Of HumanResourcesEnums.PlanStatus), ByVal stampStates As IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz), ByVal showDeleted As Boolean, ByVal showPause As Boolean, ByVal employmentUID As Guid)

End Interface
End Namespace
