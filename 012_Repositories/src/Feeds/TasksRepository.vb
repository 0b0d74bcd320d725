' Gives read-only access to task rows by projecting each one into a TaskData with its kind,
' identifier and title. Each public method opens its own context from the injected factory. It
' then filters the shared projection from GetTasks and materialises the result before the context
' is disposed.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Feeds
Imports Models.Repositories

Namespace Feeds
Public Class TasksRepository
    Implements IGenericReadOnlyRepository(Of TaskData, Guid)

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If
        Me._contextFactory = contextFactory
    End Sub

    Public Function GetItem(id As Guid) As TaskData Implements IGenericReadOnlyRepository(Of TaskData, Guid).GetItem
        Using context = Me._contextFactory()
            ' Returns Nothing when no task has the identifier.
            Return Me.GetTasks(context).FirstOrDefault(Function(x) x.TaskUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of TaskData)) As IEnumerable(Of TaskData) Implements IGenericReadOnlyRepository(Of TaskData, Guid).GetItems
        If query Is Nothing Then
            Throw New ArgumentNullException(NameOf(query))
        End If
        Using context = Me._contextFactory()
            ' ToList runs the query while the context is still open, so the caller gets loaded
            ' objects rather than a query tied to a disposed context.
            Return Me.GetTasks(context).Where(query.AsExpression).ToList
        End Using
    End Function

    Private Function GetTasks(context As Entities) As IQueryable(Of TaskData)
        ' Returns an unexecuted IQueryable, so the Where and FirstOrDefault added by callers
        ' become part of the same query.
        Return context.TasksSet.Select(Function(task) New TaskData() With {
            .Kind = task.Art,
            .TaskUID = task.TaskUID,
            .Title = task.Titel})
    End Function
End Class
End Namespace
