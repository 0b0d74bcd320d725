' Exposes the customer project selection command to components that need it.
Namespace CustomerManagement
    Public Interface ISelectCustomerProjectCommandComponent

        Function GetSelectCustomerProjectCommand() As ISelectCustomerProjectCommand

    End Interface
End Namespace
