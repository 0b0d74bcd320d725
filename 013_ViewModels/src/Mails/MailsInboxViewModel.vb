Imports Models.Mails
Imports ViewModels.Mails.Detail
Imports ViewModels.Mails.List
Imports ViewModels.Services

Namespace Mails
''' <summary>
''' The inbox: the mail servers, the mails of the selected server and the selected mail.
''' </summary>
Public Class MailsInboxViewModel
    Inherits AutoSaveViewModelBase

    ''' <summary>
    ''' The order matters. The inbox list takes the server list as its messenger, and the detail
    ''' takes the mail list, so each must exist before the next is built. This view model listens to
    ''' the mail list and to the detail.
    ''' </summary>
    Public Sub New(viewmodelsFactory As IMailsViewModelsFactory)
        Servers = viewmodelsFactory.GetMailServerListViewModel()
        Mails = viewmodelsFactory.GetInboxMailsListViewModel(Servers)
        Mails.AddListener(Me)
        Detail = viewmodelsFactory.GetMailDetailViewModel(Mails)
        Detail.AddListener(Me)
    End Sub

    Public ReadOnly Property Servers As MailServerListViewModel
    Public ReadOnly Property Mails As InboxMailsListViewModel
    Public ReadOnly Property Detail As MailDetailViewModel

    Public Function LoadDataAsync() As Task
        ' Only the servers are loaded here. The mails are loaded by the inbox list's handler for
        ' selected-server changes.
        Return Servers.LoadMailServersAsync()
    End Function

End Class
End Namespace
