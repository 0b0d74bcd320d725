' Returns one CustomerProject of the customer with the given id.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectCustomerProjectCommand

        Function GetProject(customerId As Guid) As CustomerProject

    End Interface
End Namespace
