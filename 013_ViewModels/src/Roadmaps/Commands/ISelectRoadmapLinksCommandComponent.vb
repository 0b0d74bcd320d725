' Provides an ISelectRoadmapLinksCommand through one getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ISelectRoadmapLinksCommandComponent

    Function GetSelectRoadmapLinksCommand() As ISelectRoadmapLinksCommand

End Interface
End Namespace
