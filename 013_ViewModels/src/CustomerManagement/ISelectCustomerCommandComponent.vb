' Exposes the customer selection command to components that need it.
Namespace CustomerManagement
    Public Interface ISelectCustomerCommandComponent

        Function GetSelectCustomerCommand() As ISelectCustomerCommand

    End Interface
End Namespace
