' Reads events joined with their business rows and returns them as read-only Event items that
' include the business name. GetItem and GetItems each open a new context from the factory and add
' a filter to the query from GetEvents. Each materializes the result before the context is
' disposed.
Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
    Public Class EventsRepository
        Implements IGenericReadOnlyRepository(Of Models.Infoboard.Event, Guid)

#Region "Private properties"

        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Rejecting a null factory here means every later read can invoke it without checking.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

        Public Function GetItem(id As Guid) As [Event] Implements IGenericReadOnlyRepository(Of [Event], Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when no event matches, including an event whose business row is
                ' missing from the join.
                Return (From x In GetEvents(context)
                        Where x.EventUID = id).FirstOrDefault
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of [Event])) As IEnumerable(Of [Event]) Implements IGenericReadOnlyRepository(Of [Event], Guid).GetItems
            ' A null query is rejected before any context is opened.
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke
                ' ToList runs inside the Using block, so the returned list no longer depends on
                ' the disposed context.
                Return GetEvents(context).
                       Where(query.AsExpression()).
                       ToList()
            End Using
        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' The inner join drops every event whose BetriebUID has no matching row in the business
        ''' set, so such events are never returned by either lookup.
        ''' </summary>
        Private Function GetEvents(context As Entities) As IQueryable(Of [Event])
            Return From ev In context.EventsSet
                   Join business In context.FST_BetriebeSet On ev.BetriebUID Equals business.BetriebUID
                   Select New [Event] With {
                       .BusinessUID = ev.BetriebUID,
                       .BusinessName = business.Bezeichnung,
                       .Color = ev.Farbe,
                       .EndDay = ev.EndeDatum,
                       .EndTime = ev.EndeZeit,
                       .EventUID = ev.EventUID,
                       .Name = ev.Bezeichnung,
                       .StartDay = ev.StartDatum,
                       .StartTime = ev.StartZeit
                   }
        End Function

#End Region

    End Class

End Namespace
