' Declares a component building an IEditUserStoryCommand, optionally from a given user story data
' component system.
Imports Models.TaskManagement

Namespace TaskManagement.UserStories
    Public Interface IEditUserStoryCommandComponent

        Function GetEditUserStoryCommand(Optional dataComponents As IUserStoryDataComponentSystem = Nothing) As IEditUserStoryCommand

    End Interface
End Namespace
