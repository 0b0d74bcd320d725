' Hands the employments module each command it uses, from editing categories, groups and types to
' role selection, feeds, mail sending and task creation. Each getter returns an interface.
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Employments.Commands
Imports ViewModels.Feeds.Commands
Imports ViewModels.Mails.Commands
Imports ViewModels.Tasks


Namespace Employments
	Public Interface IEmploymentsModuleCommandFactory

		Function GetEditCategoriesCommand() As IEditCategoriesCommand

		Function GetEditGroupsCommand() As IEditGroupsCommand

		Function GetEditTypesCommand() As IEditTypesCommand

		Function GetNewHashsedPasswordCommand() As IGetNewHashedPasswordCommand

		Function GetSelectEmployeeRoleCommand() As ISelectEmployeeRoleCommand

		Function GetFeedsCommand() As IFeedEntryCommand

		''' <summary>
		''' Fully qualified because both imported namespaces, Common.Commands and Mails.Commands,
		''' declare an ISendMailCommand, so the bare name would be ambiguous.
		''' </summary>
		Function GetSendMailCommand() As ViewModels.Common.Commands.ISendMailCommand

		Function GetCreateTaskCommand() As ICreateTaskCommand
	End Interface
End Namespace
