' Pairs a GoalUID with a RoadmapUID under its own Guid, with TaskGoals and Roadmaps references.
Partial Public Class Goalzuweisungen
    Public Property ZuweisungUID As Guid
    Public Property GoalUID As Guid
    Public Property RoadmapUID As Guid
    Public Overridable Property TaskGoals As TaskGoals
    Public Overridable Property Roadmaps As Roadmaps
End Class
