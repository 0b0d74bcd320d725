Imports HumanResourcesEnums
Imports Models.Mails
Imports ViewModels.Services

Namespace Mails.List
''' <summary>
''' The mails stored with one linked object. LoadMailsAsync without arguments reloads those of the
''' object loaded last.
''' </summary>
Public Class StoredMailsListViewModel
    Inherits MailsListViewModelBase

    ''' <summary>
    ''' These fields keep the last link so the parameterless LoadMailsAsync can reload it. _linkId
    ''' stays Nothing until the first call with arguments.
    ''' </summary>
    Private _linkTyp As MailLinkTypen
    Private _linkId As Guid?

    Public Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
        MyBase.New(repository, services, commands)
    End Sub

    Public Overrides ReadOnly Property ListViewMode As MailListViewMode
        Get
            Return MailListViewMode.Stored
        End Get
    End Property

    Public Function LoadMailsAsync(linkTyp As MailLinkTypen, linkId As Guid) As Task
        _linkTyp = linkTyp
        _linkId = linkId
        ' The returned task is that of the parameterless overload, so awaiting this call awaits
        ' the whole load.
        Return LoadMailsAsync()
    End Function

    Public Async Function LoadMailsAsync() As Task
        ' Before any link was given, a reload does nothing.
        If Not _linkId.HasValue Then Return
        ' The fields are copied into locals so the background query uses the link current at call
        ' time, even if a later call changes the fields meanwhile.
        Dim linkTyp = _linkTyp, linkId = _linkId.Value
        Try
            BusyOperations += 1
            SetMails(Await Task.Factory.StartNew(Function() _repository.Mails.GetMails(linkTyp, linkId).Select(Function(mail) ListMail.Create(mail, True)).ToList()))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingMails)
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
