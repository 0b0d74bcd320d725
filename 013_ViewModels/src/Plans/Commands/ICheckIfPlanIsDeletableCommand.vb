' Declares a Boolean check of whether the plan with the given Guid may be deleted.
Namespace Plans.Commands
Public Interface ICheckIfPlanIsDeletableCommand

    Function IsPlanDeletable(ByVal planId As Guid) As Boolean

End Interface
End Namespace
