' Declares setting plan states for an event by Guid and returning a PlanStateSetResult. The
' ISetPlanStatesUnitOfWork parameter is optional and defaults to Nothing.
Namespace Plans.Commands
Public Interface ISetEventPlanStatesCommand

    Function SetPlanStates(ByVal eventId As Guid,
                           Optional ByVal currentRepository As Models.Plans.ISetPlanStatesUnitOfWork = Nothing) _
                           As PlanStateSetResult

End Interface
End Namespace
