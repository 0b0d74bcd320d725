' Creates a customer project and returns its Guid.
Namespace CustomerManagement
    Public Interface ICreateCustomerProjectCommand

        Function CreateProject() As Guid

    End Interface
End Namespace
