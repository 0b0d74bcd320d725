' Declares editing a plan by Guid, with a Boolean outcome for the caller.
Namespace Plans.Commands
Public Interface IEditPlanCommand

    Function EditPlan(ByVal id As Guid) As Boolean

End Interface
End Namespace
