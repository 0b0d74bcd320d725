Imports System.Linq.Expressions
Imports Models.Feeds
Imports Models.Repositories

Namespace Feeds.Queries
    ''' <summary>
    ''' The feeds that start a conversation about one linked object (all of them for no link) and
    ''' that the employment wrote or received, kept or dropped by the on-hold, unread and read
    ''' switches; read feeds only from the last given days.
    ''' </summary>
    Public Class FeedsForLinkedObjectQuery
        Implements IQuery(Of Feed)

        Private _employmentUID As Guid
        Private _receivedFeedIds As IEnumerable(Of Guid)
        Private _linkType As LinkTypes
        Private _linkUID As Guid
        Private _showOnHold As Boolean
        Private _showUnread As Boolean
        Private _showRead As Boolean
        Private _readSince As Date

        Public Sub New(employmentUID As Guid, receivedFeedIds As IEnumerable(Of Guid), linkType As LinkTypes, linkUID As Guid, showOnHold As Boolean, showUnread As Boolean, showRead As Boolean, showReadOfLastDays As Integer)
            _employmentUID = employmentUID
            ' The ids are copied to a list once, so a lazy sequence is not run again. Nothing
            ' becomes no received ids, which leaves only the feeds the employment created.
            _receivedFeedIds = If(receivedFeedIds, New Guid() {}).ToList()
            _linkType = linkType
            _linkUID = linkUID
            _showOnHold = showOnHold
            _showUnread = showUnread
            _showRead = showRead
            ' This is the cut-off for read feeds, at midnight. For example, 7 keeps read feeds
            ' created from seven days before today. It is compared with CreatedAt, not with when
            ' the feed was read.
            _readSince = Date.Today.AddDays(-showReadOfLastDays)
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Feed, Boolean)) Implements IQuery(Of Feed).AsExpression
            Dim id As Guid? = _linkUID
            ' This is computed once, outside the lambda. When it is true the link filter is off
            ' and a feed linked to any object passes.
            Dim all = _linkType = LinkTypes.None OrElse _linkUID = Guid.Empty
            ' Only feeds that answer nothing pass, that is, conversation starts. A link type
            ' outside the six listed matches nothing unless all is true. Read feeds need showRead
            ' and a CreatedAt on or after the cut-off, while unread ones need only showUnread. For
            ' example, showRead False drops every read feed whatever its age.
            Return Function(x) Not x.AnsweredFeedUID.HasValue _
                    AndAlso (x.CreatorUID = _employmentUID OrElse _receivedFeedIds.Contains(x.FeedUID)) _
                    AndAlso (all _
                        OrElse (_linkType = LinkTypes.Customer AndAlso x.CustomerUID = id) _
                        OrElse (_linkType = LinkTypes.CustomerProject AndAlso x.CustomerProjectUID = id) _
                        OrElse (_linkType = LinkTypes.Event AndAlso x.EventUID = id) _
                        OrElse (_linkType = LinkTypes.Meeting AndAlso x.MeetingUID = id) _
                        OrElse (_linkType = LinkTypes.Task AndAlso x.TaskUID = id) _
                        OrElse (_linkType = LinkTypes.Sprint AndAlso x.SprintUID = id)) _
                    AndAlso (_showOnHold OrElse Not x.IsOnHold) _
                    AndAlso If(x.HasBeenRead, _showRead AndAlso x.CreatedAt >= _readSince, _showUnread)
        End Function
    End Class
End Namespace
