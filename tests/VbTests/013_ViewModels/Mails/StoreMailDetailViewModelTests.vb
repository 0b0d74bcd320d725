Namespace ViewModelsMails
    ''' <summary>The detail of a stored mail over the mails unit of work the program hands in.</summary>
    Public Class StoreMailDetailViewModelTests
        <Xunit.Fact>
        Public Async Function ASelectedMailAnnouncesItsVisibility() As Task
            Dim mail As New Models.Mails.Mail With {.Id = Guid.NewGuid(), .Visibility = HumanResourcesEnums.Sichtbarkeitslevel.Manager}
            Dim mails = New InterfaceFake(Of Models.Mails.IMailsRepository)().Answer("GetMail", Function(a) mail)
            Dim viewModel As New ViewModels.Mails.Detail.StoreMailDetailViewModel(New InterfaceFake(Of Models.Mails.IMailsUnitOfWork)().Answer("get_Mails", Function(a) mails.Instance).Instance, Nothing, New InterfaceFake(Of ViewModels.Mails.IMailsCommandsFactory)().Instance)
            Dim announced As New List(Of String)
            AddHandler viewModel.PropertyChanged, Sub(sender, e) announced.Add(e.PropertyName)
            Await viewModel.TrySetMailAsync(mail)
            Xunit.Assert.Contains(NameOf(viewModel.Visibility), announced)
        End Function
    End Class
End Namespace
