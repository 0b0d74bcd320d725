' Provides an ISelectGoalCommand through one getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ISelectGoalCommandComponent

    Function GetSelectGoalCommand() As ISelectGoalCommand

End Interface
End Namespace
