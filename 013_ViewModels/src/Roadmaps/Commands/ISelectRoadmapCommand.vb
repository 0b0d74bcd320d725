' Declares a parameterless selection that returns a Roadmap.
Imports Models.Roadmaps

Namespace Roadmaps.Commands
Public Interface ISelectRoadmapCommand

    Function SelectRoadmap() As Roadmap

End Interface
End Namespace
