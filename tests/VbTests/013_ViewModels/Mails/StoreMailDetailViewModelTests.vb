Namespace ViewModelsMails
    ''' <summary>The detail of a stored mail over the mails unit of work the program hands in.</summary>
    Public Class StoreMailDetailViewModelTests
        <Xunit.Fact>
        Public Async Function ASelectedMailAnnouncesItsVisibility() As Task
            ' The Manager visibility is set so that taking the mail has a Visibility value to
            ' announce.
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .Visibility = HumanResourcesEnums.Sichtbarkeitslevel.Manager}
            Dim viewModel = NewViewModel(mail, New InterfaceFake(Of ViewModels.Mails.IMailsCommandsFactory)().Instance)
            ' A ConcurrentQueue lets PropertyChanged be raised from background threads while the
            ' test reads the names.
            Dim announced As New System.Collections.Concurrent.ConcurrentQueue(Of String)
            AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Enqueue(e.PropertyName)
            Await viewModel.TrySetMailAsync(mail)
            Xunit.Assert.Contains(NameOf(viewModel.Visibility), announced)
        End Function

        <Xunit.Fact>
        Public Async Function AMailLinkedToACustomerIsShownWithoutACommandsFactory() As Task
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .LinkTyp = HumanResourcesEnums.MailLinkTypen.Customer, .LinkId = Guid.NewGuid()}
            ' No commands factory is passed, so the link cannot be resolved or changed.
            Dim viewModel = NewViewModel(mail, Nothing)
            Dim announced As New System.Collections.Concurrent.ConcurrentQueue(Of String)
            AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Enqueue(e.PropertyName)
            Await viewModel.TrySetMailAsync(mail)
            ' WaitFor polls until IsLinkNotOk has been announced, since the link check may finish
            ' after TrySetMailAsync returns.
            Await DataTests.MariaDb.WaitFor(Function() announced.Contains(NameOf(viewModel.IsLinkNotOk)))
            Xunit.Assert.True(viewModel.IsLinkNotOk)
            ' Without a commands factory the link is flagged as not ok, and setting a link is
            ' disabled.
            Xunit.Assert.False(viewModel.CanSetLink)
        End Function

        <Xunit.Fact>
        Public Async Function AnOlderLinkNameLookupFinishingLastLeavesTheNewLinksName() As Task
            Dim oldLink = Guid.NewGuid(), newLink = Guid.NewGuid()
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .LinkTyp = HumanResourcesEnums.MailLinkTypen.Customer, .LinkId = oldLink}
            Dim started As New System.Threading.ManualResetEventSlim(), release As New System.Threading.ManualResetEventSlim()
            ' The first lookup, for the old link, is held until the lookup for the new link is shown.
            Dim names = New InterfaceFake(Of ViewModels.Common.Commands.IGetObjectNameCommand)().Answer("GetCustomerName",
                Function(a)
                    ' Any link other than the old one resolves at once to "Neu".
                    If Not oldLink.Equals(a(0)) Then Return "Neu"
                    ' The old lookup signals that it has started and then blocks for up to five
                    ' seconds before it answers "Alt".
                    started.Set()
                    release.Wait(5000)
                    Return "Alt"
                End Function)
            Dim commands = New InterfaceFake(Of ViewModels.Mails.IMailsCommandsFactory)().Answer("GetGetObjectNameCommand", Function(a) names.Instance)
            Dim viewModel = NewViewModel(mail, commands.Instance)
            Await viewModel.TrySetMailAsync(mail)
            ' Waiting here ensures the old lookup is in flight before the link changes.
            started.Wait(5000)
            viewModel.LinkId = newLink
            ' The new link's name must be shown while the old lookup is still blocked.
            Await DataTests.MariaDb.WaitFor(Function() viewModel.LinkName = "Neu")
            ' Releasing the old lookup lets it finish last. The wait that follows gives a stale
            ' "Alt" the chance to overwrite the name.
            release.Set()
            Await DataTests.MariaDb.WaitFor(Function() viewModel.LinkName <> "Neu")
            ' The name must still be "Neu", so the result of the outdated lookup was discarded.
            Xunit.Assert.Equal("Neu", viewModel.LinkName)
        End Function

        <Xunit.Fact>
        Public Async Function AMailShowsItsCategoryAndGroupWithoutServices() As Task
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .CategoryId = Guid.NewGuid(), .CategoryName = "Angebot", .GroupId = Guid.NewGuid(), .GroupName = "Vertrieb"}
            Dim viewModel = NewViewModel(mail, Nothing)
            Await viewModel.TrySetMailAsync(mail)
            ' The category and group names are joined as "Angebot / Vertrieb" without any service
            ' being involved.
            Xunit.Assert.Equal("Angebot / Vertrieb", viewModel.CategoryGroupName)
        End Function

        <Xunit.Fact>
        Public Async Function ACancelledCategoryAndGroupSelectionLeavesTheMail() As Task
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .CategoryId = Guid.NewGuid(), .CategoryName = "Angebot"}
            Dim viewModel = NewViewModel(mail, New InterfaceFake(Of ViewModels.Mails.IMailsCommandsFactory)().Instance)
            Await viewModel.TrySetMailAsync(mail)
            ' The fake factory offers no selection, which stands for a cancelled dialog.
            viewModel.SetCategoryGroup()
            ' A cancelled selection must leave the mail's category untouched.
            Xunit.Assert.Equal("Angebot", mail.CategoryName)
        End Function

        Private Shared Function NewViewModel(mail As Models.Mails.Mail, commands As ViewModels.Mails.IMailsCommandsFactory) As ViewModels.Mails.Detail.StoreMailDetailViewModel
            ' Every GetMail call returns the given mail, whatever the arguments.
            Dim mails = New InterfaceFake(Of Models.Mails.IMailsRepository)().Answer("GetMail", Function(a) mail)
            ' "get_Mails" is the getter of the unit of work's Mails property, which hands out the
            ' fake repository. The second constructor argument is Nothing.
            Return New ViewModels.Mails.Detail.StoreMailDetailViewModel(New InterfaceFake(Of Models.Mails.IMailsUnitOfWork)().Answer("get_Mails", Function(a) mails.Instance).Instance, Nothing, commands)
        End Function
    End Class
End Namespace
