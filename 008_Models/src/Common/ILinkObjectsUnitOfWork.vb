' Bundles one repository per ObjectLink member: tasks, employments, customers, customer projects,
' events and sprints. Every kind of linkable object is therefore reachable through one unit of
' work.
Imports Models.Common
Imports Models.TaskManagement

Namespace Common
    Public Interface ILinkObjectsUnitOfWork

        ReadOnly Property Tasks As ITasksRepository
        ReadOnly Property Employments As Employees.IEmploymentsRepository

        ReadOnly Property Customer As CustomerManagement.ICustomersRepository
        ReadOnly Property CustomerProjects As CustomerManagement.ICustomerProjectRepository

        ReadOnly Property Events As Models.Events.IEventsRepository

        ReadOnly Property Sprints As ISprintsRepository

    End Interface
End Namespace
