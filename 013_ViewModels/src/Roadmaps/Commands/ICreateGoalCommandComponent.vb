' Provides an ICreateGoalCommand through one getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ICreateGoalCommandComponent

    Function GetCreateGoalCommand() As ICreateGoalCommand

End Interface
End Namespace
