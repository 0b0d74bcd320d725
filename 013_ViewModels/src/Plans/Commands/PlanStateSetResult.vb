' Returns plan statuses keyed by Guid as a read-only property.
Namespace Plans.Commands
Public Structure PlanStateSetResult

  Public ReadOnly Property SetStates As Dictionary(Of Guid, HumanResourcesEnums.PlanStatus)

  Sub New(setStates As Dictionary(Of Guid, HumanResourcesEnums.PlanStatus))
    ' A Nothing argument is replaced with an empty dictionary, so instances built here never
    ' expose Nothing.
    _SetStates = If(setStates, New Dictionary(Of Guid, HumanResourcesEnums.PlanStatus))
  End Sub

End Structure
End Namespace
