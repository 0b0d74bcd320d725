' Defines the factory through which the event module reaches its helper commands, plus a separate
' command that shows an event by id. The factory inherits the cashbook and document command
' factories, so one reference exposes their getters together with the ones declared here for
' plans, customers, members, notes, rooms, tasks, worktimes, RTF files and more. Each getter
' returns an interface, so a view model depends on none of the implementations.
Imports Models.Events
Imports ViewModels.Cashbook
Imports ViewModels.CustomerManagement
Imports ViewModels.CustomerManagement.Commands
Imports ViewModels.Documents
Imports ViewModels.Documents.Commands
Imports ViewModels.EventManagement.Commands
Imports ViewModels.Plans.Commands
Imports ViewModels.Worktimes.Commands

Namespace EventManagement
	''' <summary>
	''' The two Inherits lines merge both base factories into this one, so a class implementing it
	''' must also implement every member of both bases.
	''' </summary>
	Public Interface IEventModuleCommandsFactory
		Inherits ICashbookModuleCommandsFactory
		Inherits IDocumentCommandsFactory
		Function GetCopyPlansFromEventCommand() As ICopyPlansFromEventCommand
		Function GetCreateCustomerCommand() As ICreateCustomerCommand
		Function GetCreateEventCommand() As ICreateEventCommand
        ''' <summary>
        ''' Plans.Commands is imported as well, so these prefixes only spell out where each plan
        ''' command comes from.
        ''' </summary>
        Function GetCreatePlansCommand() As Plans.Commands.ICreatePlansCommand
        Function GetCheckIfPlanIsDeletableCommand() As Plans.Commands.ICheckIfPlanIsDeletableCommand
        Function GetEditEventCommand() As IEditEventCommand
        Function GetEditForeignMemberCommand() As IEditForeignMemberCommand
        Function GetEditPlanCommand() As Plans.Commands.IEditPlanCommand
		Function GetEventPermissionsCommand() As IGetEventPermissionsCommand
        Function GetGetPlanOverlappingsCommand() As Plans.Commands.IGetPlanOverlappingsCommand
        Function GetGetRtfTemplatesCommand() As Common.Commands.IGetRtfTemplatesCommand
        Function GetMemberSearchCommand() As IMemberSearchCommand
        Function GetSearchPlanEmploymentCommand() As Plans.Commands.ISearchPlanEmploymentCommand
        Function GetSelectContactCommand() As ISelectCustomerContactPersonCommand
        Function GetSelectCustomerProjectCommand() As ISelectCustomerProjectCommand
        Function GetSearchMeetingCommand() As MeetingManagement.Commands.ISearchMeetingCommand
        Function GetSelectParentNoteCommand() As Notes.ISelectParentNoteCommand
        Function GetSelectSeatingPlanCommand() As Rooms.Commands.ISelectSeatingPlanCommand
        Function GetSetStatesCommand() As Plans.Commands.ISetEventPlanStatesCommand
        Function GetTargetAllocationCommand() As Plans.Commands.IGetTargetAllocationCommand
        Function GetUserDecisionsCommand() As IUserDecisionCommand
        Function GetSelectBusinessDepartmentCommand() As Assignments.Commands.ISelectBusinessDepartmentCommand
        Function GetSelectFullAssignmentCommand() As Assignments.Commands.ISelectFullAssignmentCommand
        Function GetCreateViewCommand() As Common.ICreateViewCommand
        ''' <summary>
        ''' Shadows hides an inherited getter of the same name, so a reference typed as this
        ''' interface yields the Common edit-categories command, while a reference typed as a base
        ''' interface still calls the base member; if a base declares it, an implementing class must
        ''' implement both.
        ''' </summary>
        Shadows Function GetEditCategoriesCommand() As Common.IEditCategoriesCommand
        ''' <summary>
        ''' Shadowed for the same reason as the categories getter, returning the Common groups
        ''' command.
        ''' </summary>
        Shadows Function GetEditGroupsCommand() As Common.IEditGroupsCommand
        Function GetEditStatesCommand() As Common.IEditStatesCommand
        ''' <summary>
        ''' Also shadowed, returning the Common types command.
        ''' </summary>
        Shadows Function GetEditTypesCommand() As Common.IEditTypesCommand
        Function GetSelectTeamCommand() As Organization.Commands.ISelectTeamCommand
        Function GetSelectCategoryAndGroupCommand() As Common.Commands.ISelectCategoryGroupCommand
        Function GetGetVisibilityCommand() As Common.Commands.IGetVisibilityCommand
        Function GetPushNotificationCommand() As PushNotifications.IPushNotificationCommand
        Function GetGetVisibilitiesIdsCommand() As Common.Visibilities.IGetVisibilitiesIdsCommand
        Function GetSelectCustomerAddressCommand() As CustomerManagement.ISelectCustomerAddressCommand
        ''' <summary>
        ''' Returns the same base-folder and attachment-folder command interfaces that the document
        ''' component interfaces hand out.
        ''' </summary>
        Function GetGetBaseFolderCommand() As Documents.Commands.IGetBaseFoldersCommand
        Function GetGetAttachmentLinkFolderCommand() As Documents.Commands.IGetAttachmentLinkFolderCommand
        Function GetSmartDocxCommand() As Documents.IViewSmartDocxCommand
        Function GetGetEmployeeCommand() As Employees.IGetEmploymentCommand
        Function GetCreateWishCommand() As Wishes.Commands.ICreateWishCommand
        Function GetSelectLocationCommand() As LocationManagement.ISelectLocationCommand
        ''' <summary>
        ''' Commands here resolves to EventManagement.Commands, the namespace that holds
        ''' ISearchEventCommand and ISelectEventTemplateCommand.
        ''' </summary>
        Function GetSelectEventCommand() As Commands.ISearchEventCommand
        Function GetSelectEventTemplateCommand() As Commands.ISelectEventTemplateCommand
        Function GetCreateNoteCommand() As Notes.ICreateNoteCommand
        Function GetEditNoteCommand() As Notes.IEditNoteCommand
        Function GetPrintNoteCommand() As Notes.IPrintNoteCommand
        Function GetSwitchNoteLinkCommand() As Notes.ISwitchNoteLinkCommand
        Function GetGetOpeningHoursCommand() As Organization.Commands.IGetOpeningHoursCommand
        Function GetPrintReportCommand() As Reports.IPrintReportCommand
        Function GetRoomReservationCommand() As Rooms.Commands.IReservationCommand
        Function GetSelectedRoomCommand() As Rooms.Commands.ISelectRoomCommand
        ''' <summary>
        ''' RTF work comes from the IO namespaces: editing returns an IEditRtfTextCommand, while
        ''' loading and saving return the plain IO file commands.
        ''' </summary>
        Function GetEditRtfCommand() As IO.Commands.IEditRtfTextCommand
        Function GetLoadRtfCommand() As IO.ILoadRtfFromFileCommand
        Function GetSaveRtfCommand() As IO.ISaveRtfToFileCommand
        ''' <summary>
        ''' Task commands mix two namespaces: job actions, contexts and projects come from
        ''' TaskManagement, and tasks, tickets and printing come from Tasks.
        ''' </summary>
        Function GetCreateActionCommand() As TaskManagement.ICreateJobActionCommand
        Function GetCreateTaskCommand() As Tasks.ICreateTaskCommand
        Function GetCreateTaskTicketCommand() As Tasks.IGenerateTaskTicketCommand
        Function GetEditActionCommand() As TaskManagement.IEditJobActionCommand
        Function GetEditTaskCommand() As Tasks.IEditTaskCommand
        Function GetSelectContextCommand() As TaskManagement.ISelectContextCommand
        Function GetSelectTaskCommand() As TaskManagement.ISelectTaskCommand
        Function GetSelectTaskFolderCommand() As TaskManagement.ISelectProjectCommand
        ''' <summary>
        ''' Sprint selection comes from ViewModels.Solrotro.
        ''' </summary>
        Function GetSelectSprintCommand() As Solrotro.ISelectSprintCommand
        Function GetPrintTaskCommand() As Tasks.IPrintTaskCommand
        Function GetCreateWorktimeCommand() As Worktimes.Commands.ICreateWorktimeCommand
        Function GetEditWorktimeCommand() As Worktimes.Commands.IEditWorktimeCommand
    End Interface

	''' <summary>
	''' Kept outside the factory; it shows the event with the given id and gives the caller no
	''' result back.
	''' </summary>
	Public Interface IShowEventCommand

		Sub ShowEvent(id As Guid)

	End Interface
End Namespace
