' Prints the customer project with the given id.
Namespace CustomerManagement
    Public Interface IPrintCustomerProjectCommand

        Sub PrintCustomerProject(projectUID As Guid)

    End Interface
End Namespace
