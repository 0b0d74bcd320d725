' Declares a component that supplies an ISelectUserStoryCommand instance.
Namespace TaskManagement.UserStories
    Public Interface ISelectUserStoryCommandComponent

        Function GetSelectUserStoryCommand() As ISelectUserStoryCommand

    End Interface
End Namespace
