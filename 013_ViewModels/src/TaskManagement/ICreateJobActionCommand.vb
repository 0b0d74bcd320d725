' Declares a command creating a job action from the given data, returning a Boolean.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ICreateJobActionCommand
        Function CreateAction(actionData As NewActionData) As Boolean
    End Interface
End Namespace
