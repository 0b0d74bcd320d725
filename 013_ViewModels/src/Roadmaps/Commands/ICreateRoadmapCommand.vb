' Declares creating a Roadmap without parameters and returning the new object.
Imports Models.Roadmaps

Namespace Roadmaps.Commands
Public Interface ICreateRoadmapCommand

    Function CreateRoadmap() As Roadmap

End Interface
End Namespace
