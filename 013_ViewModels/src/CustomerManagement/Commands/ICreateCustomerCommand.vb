' Creates a customer and returns a Guid that identifies it.
Namespace CustomerManagement.Commands
    Public Interface ICreateCustomerCommand

        Function CreateCustomer() As Guid

    End Interface
End Namespace
