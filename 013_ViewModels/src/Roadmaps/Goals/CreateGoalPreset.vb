Namespace Roadmaps.Goals
    ''' <summary>
    ''' Values a new goal starts with: the roadmaps it is assigned to and, for a sub-goal, its parent.
    ''' </summary>
    Public Class CreateGoalPreset
        Public Property Assignments As IEnumerable(Of RoadmapAssignmentPreset)
        Public Property ParentId As Guid?
        Public Property ParentName As String

        Public Class RoadmapAssignmentPreset
            Public Property RoadmapId As Guid
            Public Property RoadmapColor As Integer
            Public Property RoamapName As String
        End Class
    End Class
End Namespace
