' Opens warning type editing and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface IEditWarningTypesCommand

        Function EditWarningTypes() As Boolean

    End Interface
End Namespace
