' Selects one user story, optionally using a supplied function that loads the list of stories from
' a data component.
Imports Models.TaskManagement

Namespace TaskManagement.UserStories
    Public Interface ISelectUserStoryCommand

        Function SelectUserStory(Optional loadingFunc As Func(Of IUserStoryDataComponent, IList(Of UserStory)) = Nothing) As UserStory

    End Interface
End Namespace
