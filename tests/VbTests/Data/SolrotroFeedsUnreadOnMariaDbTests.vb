Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.Feeds
Imports Repositories.Solrotro
Imports ViewModels.Solrotro
Imports Xunit

Namespace DataTests
    ''' <summary>013's feeds page on 012's Solrotro unit of work on MariaDB.</summary>
    Public Class SolrotroFeedsUnreadOnMariaDbTests
        ''' <summary>
        ''' Three feeds are sent to the reader and loaded as unread, then a read mark is written
        ''' straight to the database; RefreshFeedsAsync has to pick up that mark, which lowers the
        ''' single-conversation count and the sender group's count.
        ''' </summary>
        <Fact>
        Public Async Function RefreshCountsAFeedReadElsewhereAsReadInItsSendersGroup() As Task
            ' Reader and writer each get an employee and an employment; the feeds and receivers
            ' refer to the employment IDs.
            Dim reader As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid()}
            Dim writer As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid()}
            Store(New ADR With {.MitarbeiterUID = reader.MitarbeiterUID, .Rufname = "Ida"}, reader, New ADR With {.MitarbeiterUID = writer.MitarbeiterUID, .Rufname = "Ole"}, writer)
            Dim sent As New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            ' Each feed has its own title and the writer's employment as creator.
            Dim feeds = Enumerable.Range(1, 3).Select(Function(i) New Feed With {.FeedUID = Guid.NewGuid(), .Title = $"Frage {i}", .CreatorUID = writer.BeschäftigungUID, .CreatedAt = Date.Now}).ToList()
            For Each feed In feeds
                sent.Feeds.Add(feed)
                ' Each feed is addressed to the reader through a Receiver whose LinkUID is the
                ' feed's UID.
                sent.Receivers.Add(New Receiver With {.AssignmentUID = Guid.NewGuid(), .LinkType = EmpfängerLinkTypen.Gruppenbeschäftigung, .LinkUID = feed.FeedUID,
                                                      .ReceiverType = EmpfängerTypen.Mitarbeiter, .ReceiverUID = reader.BeschäftigungUID})
            Next
            sent.SaveChanges()
            ' The view model works on its own unit of work, separate from the one that sent the
            ' feeds.
            Dim viewModel As New SolrotroFeedsViewModel(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing), reader.BeschäftigungUID, New Rethrowing())
            Await viewModel.LoadFeedsAsync()
            Assert.Equal(3, viewModel.UnreadFeedsInSingleConversations)

            ' The read mark is written outside the view model, so only the refresh below can see
            ' it.
            Store(New Lesevermerke With {.VermerkUID = Guid.NewGuid(), .BeschäftigungUID = reader.BeschäftigungUID, .LinkUID = feeds(0).FeedUID, .GelesenAm = Date.Now})
            Await viewModel.RefreshFeedsAsync()

            ' Three feeds minus the one marked read leaves 2.
            Assert.Equal(2, viewModel.UnreadFeedsInSingleConversations)
            ' All feeds have one creator, so there is exactly one sender group, keyed by the
            ' writer's employment.
            Dim group = viewModel.FeedsBySender.Single()
            Assert.Equal((writer.BeschäftigungUID, 2), (group.GroupUID, group.NewItems))
            ' The unread IDs are the second and third feeds; both sides are sorted so the order
            ' the group returns them in does not matter.
            Assert.Equal(feeds.Skip(1).Select(Function(f) f.FeedUID).OrderBy(Function(id) id), group.UnreadFeedsInGroup.OrderBy(Function(id) id))
        End Function
    End Class
End Namespace
