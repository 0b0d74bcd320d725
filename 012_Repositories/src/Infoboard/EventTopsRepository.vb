' Reads event agenda points as read-only EventTop items. GetItem and GetItems each open their own
' context from the injected factory. Each one filters the shared projection built by GetTops, so a
' read never reuses an earlier context.
Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
    ''' <summary>
    ''' Not really a repository, this class provides the agenda points of the events.
    ''' </summary>
    Public Class EventTopsRepository
        Implements IGenericReadOnlyRepository(Of Models.Infoboard.EventTop, Guid)

#Region "Private properties"

        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

        Public Function GetItem(id As Guid) As EventTop Implements IGenericReadOnlyRepository(Of EventTop, Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when no agenda point has this id.
                Return (From x In GetTops(context)
                        Where x.TopUID = id).FirstOrDefault
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of EventTop)) As IEnumerable(Of EventTop) Implements IGenericReadOnlyRepository(Of EventTop, Guid).GetItems
            Using context = _contextFactory.Invoke
                ' The query's filter is added to the projected query. ToList runs it while the
                ' context is still open, so the results are already loaded when the Using block
                ' disposes the context.
                Return GetTops(context).
                       Where(query.AsExpression()).
                       ToList()
            End Using
        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Returns a query that has not run yet and is tied to the given context, so the caller
        ''' must enumerate it before disposing that context.
        ''' </summary>
        Private Function GetTops(context As Entities) As IQueryable(Of EventTop)
            ' A missing parent agenda id becomes Guid.Empty, so top-level points carry an empty
            ' ParentUID instead of Nothing.
            Return From x In context.AgendenSet
                   Select New EventTop With {
                       .Color = x.Farbe,
                       .EventUID = x.EventUID,
                       .From = x.Start,
                       .ParentUID = If(x.ParentAgendaUID, Guid.Empty),
                       .Text = x.Text,
                       .Title = x.Bezeichnung,
                       .TopNumber = x.TOP,
                       .TopUID = x.AgendaUID,
                       .Until = x.Ende
                   }
        End Function

#End Region

    End Class
End Namespace
