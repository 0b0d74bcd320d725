' Edits the customer with the given id and returns a Boolean outcome.
Namespace CustomerManagement
    Public Interface IEditCustomerCommand

        Function EditCustomer(customerId As Guid) As Boolean

    End Interface
End Namespace
