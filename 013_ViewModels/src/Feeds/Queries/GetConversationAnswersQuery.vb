Imports System.Linq.Expressions
Imports Models.Feeds
Imports Models.Repositories

Namespace Feeds.Queries
    ''' <summary>
    ''' The answers within the conversations of the given feeds.
    ''' </summary>
    Public Class GetConversationAnswersQuery
        Implements IQuery(Of Feed)

        Private _employmentUID As Guid
        Private _feedIds As IEnumerable(Of Guid)

        Public Sub New(employmentUID As Guid, feeds As IEnumerable(Of Feed))
            _employmentUID = employmentUID
            ' Only the ids are kept, copied once. Nothing gives an empty list, so no answer
            ' matches.
            _feedIds = If(feeds, New Feed() {}).Select(Function(f) f.FeedUID).ToList()
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Feed, Boolean)) Implements IQuery(Of Feed).AsExpression
            ' An answer matches when its direct parent is one of the feeds, or when its root is.
            ' Replies to replies are found through RootUID.
            Return Function(x) x.AnsweredFeedUID.HasValue _
                    AndAlso (_feedIds.Contains(x.AnsweredFeedUID.Value) OrElse (x.RootUID.HasValue AndAlso _feedIds.Contains(x.RootUID.Value)))
        End Function
    End Class
End Namespace
