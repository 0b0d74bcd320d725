' Reads events from the Entities context and projects each row onto an [Event] model, offering
' lookup by id and filtered queries. Each public call creates its own context from the factory and
' disposes it before returning. GetEvents supplies the shared projection that both public methods
' then filter.
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.Worktimes

Namespace Worktimes
Public Class EventsRepository
    Implements IGenericReadOnlyRepository(Of [Event], Guid)

#Region "Fields"

    Private ReadOnly _contextFactory As Func(Of Entities)

#End Region

#Region "Constructors"

    Public Sub New(contextFactory As Func(Of Entities))
        ' Rejecting a null factory here keeps later Invoke calls from failing deep inside a query.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"

    Public Function GetItem(id As Guid) As [Event] Implements IGenericReadOnlyRepository(Of [Event], Guid).GetItem
        Using context = _contextFactory.Invoke()
            ' The id filter is composed onto the projected IQueryable, and FirstOrDefault returns
            ' Nothing when no event matches.
            Return GetEvents(context).FirstOrDefault(Function(x) x.EventUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of [Event])) As IEnumerable(Of [Event]) _
        Implements IGenericReadOnlyRepository(Of [Event], Guid).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
        Dim events As IEnumerable(Of [Event])
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' ToList materializes the results while the context is still open; returning the lazy
            ' query would enumerate it after disposal.
            events = GetEvents(context).Where(query.AsExpression()).ToList()
        End Using
        Return events
    End Function

    Private Function GetEvents(context As Entities) As IQueryable(Of [Event])
        Return context.EventsSet _
                      .Select(Function(x) _
                                  New [Event]() With {.BusinessUID = x.BetriebUID,
                                                      .Color = x.Farbe,
                                                      .EventEnd = x.EndeDatum,
                                                      .EventStart = x.StartDatum,
                                                      .EventUID = x.EventUID,
                                                      .Name = x.Bezeichnung,
                                                      .SortId = x.SortId})
    End Function

#End Region

End Class
End Namespace
