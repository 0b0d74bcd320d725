Imports Models.Mails
Imports ViewModels.Mails.Messages
Imports ViewModels.Services

Namespace Mails.List
''' <summary>
''' The mails of the mail server selected in the server list, as stored on this machine.
''' </summary>
Public Class InboxMailsListViewModel
    Inherits MailsListViewModelBase

    Public Sub New(repository As IMailsUnitOfWork, serverMessages As ISelectedMailServerChangedMessanger, Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
        MyBase.New(repository, services, commands)
        ' Without a messenger the list is filled only by the base class. The handler is never
        ' removed in this class.
        If serverMessages IsNot Nothing Then AddHandler serverMessages.SelectedMailServerChanged, AddressOf HandleSelectedMailServerChanged
    End Sub

    Public Overrides ReadOnly Property ListViewMode As MailListViewMode
        Get
            Return MailListViewMode.Inbox
        End Get
    End Property

    ''' <summary>
    ''' This is an event handler and cannot be awaited, so every exception from the load is caught
    ''' inside.
    ''' </summary>
    Private Async Sub HandleSelectedMailServerChanged(sender As Object, server As MailServer)
        If server Is Nothing Then
            ' A cleared server selection empties the list at once, without touching
            ' BusyOperations.
            SetMails({})
            Return
        End If
        Try
            BusyOperations += 1
            ' Local mails of the server are wrapped with ListMail.Create(mail, False). The stored
            ' list passes True instead.
            SetMails(Await Task.Factory.StartNew(Function() _repository.LocalMails.GetServerMails(server.Id).Select(Function(mail) ListMail.Create(mail, False)).ToList()))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingMails)
        Finally
            BusyOperations -= 1
        End Try
    End Sub

End Class
End Namespace
