' Declares a parameterless selection that returns a RoadmapLinks value.
Namespace Roadmaps.Commands
Public Interface ISelectRoadmapLinksCommand

    Function SelectRoadmapLinks() As RoadmapLinks

End Interface
End Namespace
