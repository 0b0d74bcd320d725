' Declares creating a Goal from an optional CreateGoalPreset, which defaults to Nothing.
Imports Models.Roadmaps.Goals

Namespace Roadmaps.Commands
Public Interface ICreateGoalCommand

    Function CreateGoal(Optional ByVal preset As ViewModels.Roadmaps.Goals.CreateGoalPreset = Nothing) As Goal

End Interface
End Namespace
