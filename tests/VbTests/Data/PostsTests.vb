Imports Lorvator.DataModels.HumanResources
Imports Models.Posts
Imports ViewModels.Services
Imports Xunit

Namespace DataTests
    ''' <summary>A meeting's posts through the employees unit of work and PostConversationViewModel, on MariaDB.</summary>
    Public Class PostsTests
        ''' <summary>The signed-in user with the employment data that posting asks for.</summary>
        Private Class PostingUser
            Inherits SignedIn
            Implements IEnvironmentInfoProvider
            ''' <summary>
            ''' The employment id comes from the inherited SignedIn. The name Uwe and color 5 match
            ''' the employee and employment stored by the test.
            ''' </summary>
            Public Function GetUserEmploymentData() As Models.Employees.Employment Implements IEnvironmentInfoProvider.GetUserEmploymentData
                Return New Models.Employees.Employment With {.EmploymentUID = Employment, .EmployeeName = "Uwe", .EmployeeColor = 5}
            End Function
        End Class

        ''' <summary>
        ''' Stores the posting user's employee and employment plus a second, linked employee. It
        ''' opens a conversation on a new meeting id linked to that second employment and posts a
        ''' message. A new view model then loads the conversation again to read the post back.
        ''' </summary>
        <Fact>
        Public Sub PostConversationLoadsAMeetingsLinkAndReadsBackANewMessageToTheLinkedEmployee()
            Dim user As New PostingUser()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Uwe", .Name = "Rau", .Rufname = "Uwe"}
            Dim linked As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Eva", .Name = "Lang", .Rufname = "Eva"}
            Dim linkedEmployment = Guid.NewGuid()
            ' The user's employment row is stored under user.Employment, the id the posting user
            ' reports as its own.
            Store(employee, New ADR_Beschäftigungen With {.BeschäftigungUID = user.Employment, .MitarbeiterUID = employee.MitarbeiterUID, .Farbe = 5},
                  linked, New ADR_Beschäftigungen With {.BeschäftigungUID = linkedEmployment, .MitarbeiterUID = linked.MitarbeiterUID})
            ' No meeting row is stored beforehand; the cleanup removes PostTermine rows with this
            ' id.
            Dim meetingId = Guid.NewGuid()
            Try
                Dim viewModel As New ViewModels.Posts.PostConversationViewModel(New Repositories.Employees.EmployeesUnitOfWork(Contexts.ContextFactory).Posts, user)
                ' Wait blocks until loading finishes, so the assertions see the loaded links and
                ' posts.
                viewModel.LoadPostsAsync(PostLinkType.Meeting, meetingId, linkedEmployment).Wait()
                Assert.Equal(PostLinkType.Meeting, viewModel.Links.Single().LinkType)
                Assert.Empty(viewModel.Posts)
                viewModel.NewText = "Raum 3 ist frei"
                viewModel.CreateMessage()

                ' A second view model on a fresh unit of work reads the post from the database and
                ' not from the first view model's state.
                Dim again As New ViewModels.Posts.PostConversationViewModel(New Repositories.Employees.EmployeesUnitOfWork(Contexts.ContextFactory).Posts, user)
                again.LoadPostsAsync(PostLinkType.Meeting, meetingId, linkedEmployment).Wait()
                Dim post = again.Posts.Single()
                Assert.Equal("Raum 3 ist frei", post.Text)
                Assert.Equal("Uwe", post.CreatorName)
                ' Eva is the employee behind the linked employment passed to LoadPostsAsync.
                Assert.Equal("Eva", post.ReceiverName)
            Finally
                ' Link rows and posts go before the employments and employees.
                RemoveRows(Function(c) c.PostTermineSet, Function(x) x.TerminUID = meetingId)
                RemoveRows(Function(c) c.PostsSet, Function(x) x.ErstellerUID = user.Employment)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = user.Employment OrElse x.BeschäftigungUID = linkedEmployment)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID OrElse x.MitarbeiterUID = linked.MitarbeiterUID)
            End Try
        End Sub

        ''' <summary>
        ''' A Posts row with the same id is stored first, so saving a new post with that id fails.
        ''' That row is then removed, and the same repository saves again.
        ''' </summary>
        <Fact>
        Public Sub APostWhoseSaveFailedIsSavedByTheNextSave()
            Dim id = Guid.NewGuid()
            Store(New Posts With {.PostUID = id, .ErstelltZeitpunkt = Date.Now})
            Try
                Dim posts As New Repositories.Posts.PostsRepository(Contexts.ContextFactory)
                posts.Add(New Post With {.Id = id, .RootId = Guid.NewGuid(), .CreatorId = Guid.NewGuid(), .Text = "Raum 3 ist frei"})
                ' ThrowsAny accepts whatever exception type the duplicate id causes.
                Assert.ThrowsAny(Of Exception)(Sub() posts.SaveChanges())
                ' Under Mono the MySQL driver may pool the failed save's connection still marked as
                ' inside its transaction; a fresh pool keeps that out of the next saves.
                MySql.Data.MySqlClient.MySqlConnection.ClearAllPools()
                ' Once the conflicting row is gone, the post still pending in the repository can
                ' be written by the next SaveChanges.
                RemoveRows(Function(c) c.PostsSet, Function(x) x.PostUID = id)

                posts.SaveChanges()
                ' A separate context checks the database itself. If Find returns no row, ?. yields
                ' Nothing and the assert fails.
                Using context = Contexts.ContextFactory.Invoke()
                    Assert.Equal("Raum 3 ist frei", context.PostsSet.Find(id)?.Text)
                End Using
            Finally
                ' Removes the row again in case an assert failed after the save.
                RemoveRows(Function(c) c.PostsSet, Function(x) x.PostUID = id)
            End Try
        End Sub
    End Class
End Namespace
