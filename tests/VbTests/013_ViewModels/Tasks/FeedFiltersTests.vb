Imports Models.Feeds
Imports ViewModels.Feeds.Queries
Imports Xunit

Public Class FeedFiltersTests

    <Fact>
    Public Sub FeedsForLinkedObject_KeepsTheObjectsConversationsTheUserWroteOrReceived()
        Dim user = Guid.NewGuid(), task = Guid.NewGuid()
        Dim received As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = Guid.NewGuid(), .TaskUID = task, .CreatedAt = Date.Today}
        Dim written As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = user, .TaskUID = task, .CreatedAt = Date.Today, .HasBeenRead = True}
        Dim oldRead As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = user, .TaskUID = task, .CreatedAt = Date.Today.AddDays(-10), .HasBeenRead = True}
        Dim onHold As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = user, .TaskUID = task, .CreatedAt = Date.Today, .IsOnHold = True}
        Dim answer As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = user, .TaskUID = task, .CreatedAt = Date.Today, .AnsweredFeedUID = received.FeedUID}
        Dim otherTask As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = user, .TaskUID = Guid.NewGuid(), .CreatedAt = Date.Today}
        Dim notMine As New Feed With {.FeedUID = Guid.NewGuid(), .CreatorUID = Guid.NewGuid(), .TaskUID = task, .CreatedAt = Date.Today}
        Dim feeds = {received, written, oldRead, onHold, answer, otherTask, notMine}

        ' The query is compiled into a delegate so its expression can be run with Where over the
        ' in-memory array instead of a database.
        Dim query = New FeedsForLinkedObjectQuery(user, {received.FeedUID}, LinkTypes.Task, task, False, True, True, 3).AsExpression().Compile()
        ' Only received and written are expected to pass. Each dropped feed differs from a kept
        ' one in one main way: oldRead is ten days older than written, onHold has IsOnHold set,
        ' answer has an AnsweredFeedUID, otherTask has another task id, and notMine, unlike
        ' received, is not in the passed id list.
        Assert.Equal({received, written}, feeds.Where(query).ToArray())

        ' The answers query gets the received feed and is expected to pick only answer, whose
        ' AnsweredFeedUID points at it.
        Dim answers = New GetConversationAnswersQuery(user, {received}).AsExpression().Compile()
        Assert.Equal({answer}, feeds.Where(answers).ToArray())
    End Sub

End Class
