' Gives read-only access to meetings. Each call opens its own context, projects TermineSet rows
' onto Meeting objects and materializes the result before the context is disposed.
Imports Models.Feeds
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories

Namespace Feeds
    Public Class MeetingsRepository
        Implements IGenericReadOnlyRepository(Of Meeting, Guid)

        Private _contextFactory As Func(Of Entities)


        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory

        End Sub

        Public Function GetItem(id As Guid) As Meeting Implements IGenericReadOnlyRepository(Of Meeting, Guid).GetItem

            Using context As Entities = _contextFactory.Invoke
                ' FirstOrDefault returns Nothing when no meeting has this id.
                Return GetMeetings(context).FirstOrDefault(Function(x) x.MeetingUID = id)
            End Using

        End Function

        Public Function GetItems(query As IQuery(Of Meeting)) As IEnumerable(Of Meeting) Implements IGenericReadOnlyRepository(Of Meeting, Guid).GetItems

            If query Is Nothing Then
                Throw New ArgumentNullException("query")
            End If

            Using context As Entities = _contextFactory.Invoke
                ' The query's expression is applied to the projection, so it is written against
                ' Meeting properties, and ToList runs it before the context is disposed.
                Return GetMeetings(context).Where(query.AsExpression).ToList
            End Using

        End Function


        ''' <summary>
        ''' Returns a query which returns all meeting entities from the database.
        ''' </summary>
        Private Function GetMeetings(context As Entities) As IQueryable(Of Meeting)
            ' Only the UID and title columns are mapped into each Meeting, and the query stays
            ' unexecuted until a caller enumerates it.
            Return context.TermineSet.Select(Function(meeting) New Meeting With {
                                                     .MeetingUID = meeting.TerminUID,
                                                     .Title = meeting.Titel
                                                  })
        End Function

    End Class
End Namespace
