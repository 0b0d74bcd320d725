' Edits the customer project with the given id and returns nothing.
Namespace CustomerManagement
    Public Interface IEditCustomerProjectCommand

        Sub EditProject(projectUID As Guid)

    End Interface
End Namespace
