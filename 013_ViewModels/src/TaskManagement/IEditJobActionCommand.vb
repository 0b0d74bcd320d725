' Declares a command that edits the job action with the given id and returns a Boolean.
Namespace TaskManagement
    Public Interface IEditJobActionCommand
        Function EditJobAction(actionId As Guid) As Boolean
    End Interface
End Namespace
