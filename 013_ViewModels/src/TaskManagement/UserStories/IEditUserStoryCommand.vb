' Creates a user story, optionally from a preset, or edits one by id, both returning a UserStory.
Imports Models.TaskManagement

Namespace TaskManagement.UserStories
    Public Interface IEditUserStoryCommand
        Function CreateUserStory(Optional preset As CreateUserStoryPreset = Nothing) As UserStory
        Function EditUserStory(id As Guid) As UserStory
    End Interface
End Namespace
