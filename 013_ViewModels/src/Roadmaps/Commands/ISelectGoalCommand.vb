' Declares a parameterless selection that returns a Goal.
Imports Models.Roadmaps.Goals

Namespace Roadmaps.Commands
Public Interface ISelectGoalCommand

    Function SelectGoal() As Goal

End Interface
End Namespace
