' Supplies the single task that a task detail report shows, fetched by id through the tasks
' repository.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports ViewModels.Reports
Imports ViewModels.Reports.Tasks

Namespace Reports.Tasks
Public Class TaskDetailDataProvider
    Implements IReportDataProvider(Of ITaskDetailFilterResolver, TaskData)

    Private _repository As Repositories.TaskManagement.TasksRepository

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _repository = New Repositories.TaskManagement.TasksRepository(contextFactory)
    End Sub
    Public Function GetData(filter As ITaskDetailFilterResolver) As IEnumerable(Of TaskData) Implements IReportDataProvider(Of ITaskDetailFilterResolver, TaskData).GetData
        ' A null filter or a filter without a task id yields an empty sequence; otherwise the one
        ' repository result is wrapped in an array, and repository exceptions reach the caller
        ' because nothing is caught here.
        If filter Is Nothing OrElse Not filter.TaskId.HasValue Then Return {}

        Return {_repository.GetTask(filter.TaskId.Value)}
    End Function
End Class
End Namespace
