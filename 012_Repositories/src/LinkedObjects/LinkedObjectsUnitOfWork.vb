' Offers three repositories through ILinkedObjectUnitOfWork: employments, customer projects and
' tasks. All three are created once in the constructor from the same context factory. The unit of
' work holds no context of its own; each repository receives the factory and uses it as it needs.
' The properties only expose the stored instances through their interface types.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.EmployeePortal
Imports Models.LinkedObjects
Imports Models.TaskManagement
Imports Repositories.EmployeePortal
Imports ICustomerProjectRepository = Models.CustomerManagement.ICustomerProjectRepository

Namespace LinkedObjects
Public Class LinkedObjectsUnitOfWork
    Implements ILinkedObjectUnitOfWork

    Private _employment As EmploymentsRepository
    Private _customerProject As Repositories.CustomerManagement.CustomerProjectsRepository
    Private _task As Repositories.TaskManagement.TasksRepository

    Public ReadOnly Property Employment As IEmploymentsRepository Implements ILinkedObjectUnitOfWork.Employment
        Get
            Return _employment
        End Get
    End Property

    Public ReadOnly Property CustomerProjects As ICustomerProjectRepository Implements ILinkedObjectUnitOfWork.CustomerProjects
        Get
            Return _customerProject
        End Get
    End Property

    Public ReadOnly Property Task As ITasksRepository Implements ILinkedObjectUnitOfWork.Task
        Get
            Return _task
        End Get
    End Property

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        ' Each repository is built once here, so every property read returns the same instance for
        ' this object's lifetime.
        _employment = New EmploymentsRepository(contextFactory)
        _customerProject = New Repositories.CustomerManagement.CustomerProjectsRepository(contextFactory)
        _task = New Repositories.TaskManagement.TasksRepository(contextFactory)
    End Sub
End Class
End Namespace
