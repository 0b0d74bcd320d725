' Creates a process and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface ICreateProcessCommand

        Function CreateProcess() As Boolean

    End Interface
End Namespace
