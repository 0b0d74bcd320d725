' Provides an IOpenRoadmapCommand through one getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface IOpenRoadmapCommandComponent

    Function GetOpenRoadmapCommand() As IOpenRoadmapCommand

End Interface
End Namespace
