Namespace Roadmaps.Chapters
    ''' <summary>
    ''' Values a new chapter starts with: the goal it belongs to and, for a sub-chapter, its parent.
    ''' </summary>
    Public Class CreateChapterPreset
        Public Property GoalId As Guid?
        Public Property GoalName As String
        Public Property ParentId As Guid?
        Public Property ParentName As String
    End Class
End Namespace
