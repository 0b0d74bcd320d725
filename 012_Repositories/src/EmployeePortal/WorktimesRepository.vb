Imports Models
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeePortal
Imports Models.Repositories
Imports EmployeePortalModels = Models.EmployeePortal
Namespace EmployeePortal
    Partial Public Class WorktimesRepository : Implements IGenericReadOnlyRepository(Of Worktime, Guid)
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetItem(id As Guid) As EmployeePortalModels.Worktime Implements IGenericReadOnlyRepository(Of Worktime, Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when no worktime has this UID. The query runs before the context
                ' is disposed.
                Return GetTimes(context).FirstOrDefault(Function(x) x.WorktimeUID = id)
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of EmployeePortalModels.Worktime)) As IEnumerable(Of EmployeePortalModels.Worktime) Implements IGenericReadOnlyRepository(Of EmployeePortalModels.Worktime, Guid).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' ToList materializes the results while the context is still open. A null query is
                ' rejected above rather than returning every worktime.
                Return GetTimes(context).Where(query.AsExpression).ToList
            End Using
        End Function

    End Class
End Namespace
