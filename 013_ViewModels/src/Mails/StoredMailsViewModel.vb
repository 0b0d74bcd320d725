' Combines a stored-mails list and a mail detail view model, both built by an injected factory,
' under an auto-saving parent. The constructor registers this instance as listener on each child,
' and creates the detail from the list, so the list must exist first. Loading is handed to the
' list: first with a link type and id, and later through a reload with no arguments.
Imports System.Threading
Imports Models.Mails
Imports System.Threading.Tasks
Imports HumanResourcesEnums
Imports ViewModels.Mails.Detail
Imports ViewModels.Mails.List
Imports ViewModels.Services

Namespace Mails
    Public Class StoredMailsViewModel
        Inherits AutoSaveViewModelBase

        Private _Mails As StoredMailsListViewModel
        Public ReadOnly Property Mails As StoredMailsListViewModel
            Get
                Return _Mails
            End Get
        End Property

        Private _Detail As MailDetailViewModel
        Public ReadOnly Property Detail As MailDetailViewModel
            Get
                Return _Detail
            End Get
        End Property

        Private _repository As IMailsUnitOfWork
        Private _commands As IMailsCommandsFactory

        Public Sub New(repository As IMailsUnitOfWork,
                       viewmodelsFactory As IMailsViewModelsFactory,
                       Optional services As IServicesFactory = Nothing,
                       Optional commands As IMailsCommandsFactory = Nothing)
            _repository = ArgumentNull(repository)
            SetServices(services)
            _commands = commands

            _Mails = viewmodelsFactory.GetStoredMailsListViewModel()
            Mails.AddListener(Me)

            ' Built after the list because the factory receives the list instance.
            _Detail = viewmodelsFactory.GetMailDetailViewModel(Mails)
            Detail.AddListener(Me)
        End Sub

        Public Async Function LoadDataAsync(linkTyp As MailLinkTypen, linkId As Guid) As Task
            Await Mails.LoadMailsAsync(linkTyp, linkId)
        End Function

        Public Async Function TryReloadMailsAsync() As Task
            ' Calls the list's overload without parameters, passing no link type or id.
            Await Mails.LoadMailsAsync()
        End Function

    End Class
End Namespace
