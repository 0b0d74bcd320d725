' Declares a command for editing smart sorts that returns a Boolean.
Namespace Tasks
    Public Interface IEditSmartSortsCommand
        Function EditSmartSorts() As Boolean
    End Interface
End Namespace
