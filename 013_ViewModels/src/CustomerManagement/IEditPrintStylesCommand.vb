' Opens print style editing and reports the outcome as a Boolean.
Namespace CustomerManagement
    Public Interface IEditPrintStylesCommand

        Function EditPrintStyles() As Boolean

    End Interface
End Namespace
