' Supplies an ICreateRoadmapCommand through a single getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ICreateRoadmapCommandComponent

    Function GetCreateRoadmapCommand() As ICreateRoadmapCommand

End Interface
End Namespace
