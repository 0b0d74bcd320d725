' Supplies an ISelectRoadmapCommand through a single getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ISelectRoadmapCommandComponent

    Function GetSelectRoadmapCommand() As ISelectRoadmapCommand

End Interface
End Namespace
