' Supplies an IOpenGoalCommand through a single getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface IOpenGoalCommandComponent

    Function GetOpenGoalCommand() As IOpenGoalCommand

End Interface
End Namespace
