' Holds optional roadmap, goal and chapter ids with their names, alongside task overwritings.
Namespace TaskManagement.UserStories
Public Class CreateUserStoryPreset
    Public Property RoadmapId As Guid?
    Public Property RoadmapName As String
    Public Property GoalId As Guid?
    Public Property GoalName As String
    Public Property ChapterId As Guid?
    Public Property ChapterName As String
    ''' <summary>
    ''' Created empty with each instance, so it is not Nothing unless reassigned.
    ''' </summary>
    Public Property TaskPresetOverwritings As New TaskPresetOverwritingsCollection
End Class
End Namespace
