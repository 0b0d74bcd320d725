' Returns one chosen Customer and takes no input.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectCustomerCommand

        Function SelectCustomer() As Customer

    End Interface
End Namespace
