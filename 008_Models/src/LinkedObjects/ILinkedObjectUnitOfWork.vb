' Bundles three repositories for linked objects: employments, customer projects and tasks.
' Employment and Task are exposed under singular property names.
Imports Models.CustomerManagement
Imports Models.EmployeePortal
Imports Models.TaskManagement

Namespace LinkedObjects
    Public Interface ILinkedObjectUnitOfWork

        ReadOnly Property Employment() As IEmploymentsRepository

        ReadOnly Property CustomerProjects() As ICustomerProjectRepository

        ReadOnly Property Task() As ITasksRepository

    End Interface
End Namespace
