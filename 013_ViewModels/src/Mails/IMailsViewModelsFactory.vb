' Creates the view models of the mails module. Most take no arguments, but the inbox list and mail
' detail view models receive a messenger, so they can react when the selected mail server or mail
' changes.
Imports ViewModels.Mails.Detail
Imports ViewModels.Mails.List
Imports ViewModels.Mails.Messages

Namespace Mails
	Public Interface IMailsViewModelsFactory
		Function GetEditMailServersViewModel() As EditMailServerViewModel

		Function GetEmploymentMailServerAssignmentsViewModel() As EmploymentMailServerAssignmentsViewModel

		Function GetSendMailViewModel() As SendMailViewModel

		Function GetMailServerListViewModel() As MailServerListViewModel

		Function GetStoredMailsListViewModel() As StoredMailsListViewModel

		Function GetInboxMailsListViewModel(serverMessages As ISelectedMailServerChangedMessanger) As InboxMailsListViewModel

		Function GetMailsInboxViewModel() As MailsInboxViewModel

		Function GetStoredMailsViewModel() As StoredMailsViewModel

		Function GetMailDetailViewModel(selectedMailMessanger As ISelectedMailChangedMessanger) As MailDetailViewModel

		Function GetStoreMailDetailViewModel() As StoreMailDetailViewModel

	End Interface
End Namespace
