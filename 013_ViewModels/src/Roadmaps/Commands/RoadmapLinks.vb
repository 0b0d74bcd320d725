' Bundles a roadmap, goal, chapter and user story into one object of settable properties.
Imports Models.Roadmaps.Goals
Imports Models.Roadmaps
Imports Models.Roadmaps.Chapters
Imports Models.TaskManagement

Namespace Roadmaps.Commands
Public Class RoadmapLinks


    Public Property Roadmap As Roadmap
    Public Property Goal As Goal
    Public Property Chapter As Chapter
    Public Property Story As UserStory

End Class
End Namespace
