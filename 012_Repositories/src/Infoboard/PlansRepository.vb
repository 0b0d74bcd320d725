Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
Partial Public Class PlansRepository
    Implements IGenericReadOnlyRepository(Of Plan, Guid)

    ''' <summary>
    ''' Each call creates its own context from this factory and disposes it before returning.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Function GetItem(id As Guid) As Plan Implements IGenericReadOnlyRepository(Of Plan, Guid).GetItem
        Using entities = _contextFactory.Invoke
            ' Returns Nothing when no plan has this UID.
            Return GetPlans(entities).FirstOrDefault(Function(x) x.PlanUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of Plan)) As IEnumerable(Of Plan) Implements IGenericReadOnlyRepository(Of Plan, Guid).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using entities = _contextFactory.Invoke
            entities.SetAsReadOnly
            ' ToList runs the query while the context is still open; a deferred query would fail
            ' after disposal.
            Return GetPlans(entities).Where(query.AsExpression).ToList
        End Using
    End Function
End Class
End Namespace
