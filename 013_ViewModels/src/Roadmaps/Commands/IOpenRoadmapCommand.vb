' Declares opening a roadmap by Guid, with a Boolean outcome for the caller.
Namespace Roadmaps.Commands
Public Interface IOpenRoadmapCommand

    Function OpenRoadmap(ByVal roadmapId As Guid) As Boolean

End Interface
End Namespace
