' Resolves the sequence of PlanStatus values a report includes.
Namespace Reports
Public Interface IPlanStatesResolver

    ReadOnly Property PlanStates As IEnumerable(Of HumanResourcesEnums.PlanStatus)

End Interface
End Namespace
