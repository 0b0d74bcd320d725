' Declares a command that edits the task action with the given id and returns a Boolean.
Imports Models.Tasks

Namespace Tasks
    Public Interface IEditTaskActionCommand
        Function EditAction(actionUID As Guid) As Boolean
    End Interface
End Namespace
