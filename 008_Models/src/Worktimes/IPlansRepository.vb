' Looks up plans by a set of plan ids.
Namespace Worktimes
Public Interface IPlansRepository
    Function GetPlans(planIds As IEnumerable(Of Guid)) As IList(Of Plan)
End Interface
End Namespace
