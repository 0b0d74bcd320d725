' Hands the mails module its clients for the inbox, the outbox and applying mail changes, plus
' commands for editing servers, sending, reading folders and selected mails, selecting linked
' employments, meetings, categories and customers, and file IO. Each getter returns an interface,
' so callers depend on no concrete class.
Imports ViewModels.Common.Commands
Imports ViewModels.Documents.IO
Imports ViewModels.Employees.Command
Imports ViewModels.Mails.Commands
Imports ViewModels.MeetingManagement.Commands

Namespace Mails
	Public Interface IMailsCommandsFactory

		Function GetChangeClient() As IChangeClient

		Function GetInboxClient() As IInboxClient

		Function GetOutboxClient() As IOutboxClient

		Function GetEditMailServersCommand() As IEditMailServerCommand

		''' <summary>
		''' Fully qualified because both imported namespaces, Common.Commands and Mails.Commands,
		''' declare an ISendMailCommand, so the bare name would be ambiguous.
		''' </summary>
		Function GetSendMailCommand() As ViewModels.Mails.Commands.ISendMailCommand

		Function GetGetMAPIFolderCommand() As IGetMAPIFolderCommand

        Function GetGetSelectedOutlookMailCommand() As IGetSelectedOutlookMailsCommand

        Function GetSelectEmploymentCommand() As ISelectEmploymentCommand
        Function GetSelectMeetingCommand() As ISearchMeetingCommand
        Function GetSelectCategoryGroupCommand() As ISelectCategoryGroupCommand
        Function GetGetObjectNameCommand() As IGetObjectNameCommand
        ''' <summary>
        ''' The customer selection commands are reached through the CustomerManagement namespace,
        ''' which this file does not import.
        ''' </summary>
        Function GetSelectCustomerCommand() As CustomerManagement.ISelectCustomerCommand
        Function GetSelectCustomerContactCommand() As CustomerManagement.ISelectCustomerContactPersonCommand
        Function GetSelectCustomerProjectCommand() As CustomerManagement.ISelectCustomerProjectCommand
        Function GetFileIOAdapter() As IFileIOAdapter
    End Interface
End Namespace
