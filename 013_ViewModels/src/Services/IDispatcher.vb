' Lets callers hand an Action to the implementation, which runs it through Invoke.
Namespace Services
    Public Interface IDispatcher
        Sub Invoke(action As Action)
    End Interface
End Namespace
