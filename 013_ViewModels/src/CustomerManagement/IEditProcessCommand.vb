' Edits the process with the given id and returns a Boolean outcome.
Namespace CustomerManagement
    Public Interface IEditProcessCommand

        Function EditProcess(processId As Guid) As Boolean

    End Interface
End Namespace
