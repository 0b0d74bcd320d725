Imports ViewModels.Absences
Imports ViewModels.Cashbook
Imports ViewModels.Common
Imports ViewModels.CustomerManagement
Imports ViewModels.Employees
Imports ViewModels.Employees.Command
Imports ViewModels.EventManagement.Commands
Imports ViewModels.Feeds.Commands
Imports ViewModels.IO
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Organization.Commands
Imports ViewModels.ProjectTimes
Imports ViewModels.Remindings
Imports ViewModels.Reports
Imports ViewModels.Reservations.Commands
Imports ViewModels.ReservationBook
Imports ViewModels.Rooms
Imports ViewModels.Rooms.Commands
Imports ViewModels.ScrumBuckets
Imports ViewModels.ServiceTrips.Commands
Imports ViewModels.Tasks
Imports ViewModels.TaskManagement
Imports ViewModels.Solrotro.Commands.Search
Imports ViewModels.Solrotro.SolrotroModels
Imports ViewModels.Mails
Imports ViewModels.Mails.Commands
Imports ViewModels.Pins
Imports ViewModels.Repositories
Imports ViewModels.Roadmaps.Commands

Namespace Solrotro

    ''' <summary>
    ''' Implementers must also supply every member of the inherited document and cashbook command
    ''' factories, so consumers need only this interface for all of them.
    ''' </summary>
    Public Interface ISolrotroCommandFactory
        Inherits Documents.IDocumentCommandsFactory
        Inherits ICashbookModuleCommandsFactory

        ''' <summary>
        ''' Every member returns a command only through its interface, so callers never depend on a
        ''' concrete command class; this interface does not settle whether a call yields a new
        ''' instance or a shared one, which is left to the implementation.
        ''' </summary>
        Function GetCreateTaskCommand() As ICreateTaskCommand
        Function GetEditTaskCommand() As IEditTaskCommand
        ''' <summary>
        ''' ISelectSprintCommand resolves to the ViewModels.Solrotro type because the enclosing
        ''' namespace takes precedence over imports. The imported ViewModels.Tasks declares a
        ''' same-named interface that has a different shape.
        ''' </summary>
        Function GetSelectSprintCommand() As ISelectSprintCommand
        Function GetSelectTaskCommand() As ISelectTaskCommand
        ''' <summary>
        ''' The member name says Create while the returned type is IGenerateTaskTicketCommand, so a
        ''' search for one name does not find the other.
        ''' </summary>
        Function GetCreateTaskTicketCommand() As IGenerateTaskTicketCommand
        Function GetSelectProjectCommand() As ISelectProjectCommand
        Function GetSelectContextCommand() As ISelectContextCommand
        Function GetPrintTaskCommand() As IPrintTaskCommand
        ''' <summary>
        ''' The feed members are grouped with the task members, but their types come from the
        ''' imported Feeds.Commands namespace.
        ''' </summary>
        Function GetCreateFeedCommand() As IFeedEntryCommand
        Function GetShowFeedsCommand() As IShowFeedCommand
        Function GetEditTaskFoldersCommand() As IEditTaskFoldersCommand
        Function GetEditBucketsCommand() As IEditScrumBucketsCommand
        ''' <summary>
        ''' The returned type is spelled IDuplicateTaskCommand while the member is spelled
        ''' GetDublicateTaskCommand; callers must use the member name exactly as declared, and
        ''' GetDublicateMeetingCommand follows the same pattern.
        ''' </summary>
        Function GetDublicateTaskCommand() As IDuplicateTaskCommand
        ''' <summary>
        ''' GetReservationsCommand returns the general reservation command, while the next two
        ''' members return separate create and edit commands, so a caller picks the member that
        ''' matches the action it needs.
        ''' </summary>
        Function GetReservationsCommand() As IReservationCommand
        Function GetCreateReservationCommand() As ICreateReservationCommand
        Function GetEditReservationCommand() As IEditReservationCommand
        ''' <summary>
        ''' IO.Commands is written out because only ViewModels.IO is imported, not its Commands
        ''' namespace.
        ''' </summary>
        Function GetEditRtfCommand() As IO.Commands.IEditRtfTextCommand
        ''' <summary>
        ''' Loading and saving RTF are separate commands from editing; a caller that edits a file's
        ''' text needs both GetLoadRtfCommand and GetSaveRtfCommand besides GetEditRtfCommand.
        ''' </summary>
        Function GetLoadRtfCommand() As ILoadRtfFromFileCommand
        Function GetSaveRtfCommand() As ISaveRtfToFileCommand
        ''' <summary>
        ''' Common.Commands is written out for the same reason as IO.Commands: only
        ''' ViewModels.Common is imported, not its Commands namespace.
        ''' </summary>
        Function GetRtfTemplatesCommand() As Common.Commands.IGetRtfTemplatesCommand
        Function GetFileCommand() As IGetBaseFolderFileCommand
        ''' <summary>
        ''' This member sits with GetFileCommand and GetGetBaseFoldersCommand because all three deal
        ''' with base folders; the other Documents commands come through the inherited
        ''' IDocumentCommandsFactory.
        ''' </summary>
        Function GetSaveBasefoldersToEnvironmentCommand() As Documents.Commands.ISaveBasefolderToEnvironmentCommand
        ''' <summary>
        ''' Notes, Documents, Messages and Addresses are not imported here, so their types stay
        ''' qualified and resolve through the enclosing namespaces.
        ''' </summary>
        Function GetCreateNoteCommand() As Notes.ICreateNoteCommand
        Function GetEditNoteCommand() As Notes.IEditNoteCommand
        Function GetPrintNoteCommand() As Notes.IPrintNoteCommand
        Function GetSelectParentNoteCommand() As Notes.ISelectParentNoteCommand
        ''' <summary>
        ''' The doubled Get is the factory prefix followed by a command type that itself begins with
        ''' Get; GetGetObjectNameCommand, GetGetVisibilitiesCommand and GetGetMapiFoldersCommand
        ''' follow the same pattern.
        ''' </summary>
        Function GetGetBaseFoldersCommand() As Documents.Commands.IGetBaseFoldersCommand
        Function GetAttachementLinkFolderCommand() As Documents.Commands.IGetAttachmentLinkFolderCommand
        Function GetViewSmartDocxCommand() As Documents.IViewSmartDocxCommand

        Function GetSwitchNoteLinkCommand() As Notes.ISwitchNoteLinkCommand

        Function GetEmploymentCommand() As IGetEmploymentCommand
        Function GetSelectEmploymentCommand() As ISelectEmploymentCommand

        Function GetSelectTeamCommand() As ISelectTeamCommand


        Function GetEditCategoriesCommand() As IEditCategoriesCommand

        Function GetEditGroupsCommand() As IEditGroupsCommand

        ''' <summary>
        ''' Unlike its neighbours, this member has no Get prefix, so callers must use the name as
        ''' declared; a Visual Basic implementer can bind any method name to it through an
        ''' Implements clause.
        ''' </summary>
        Function EditTypesCommand() As IEditTypesCommand

        Function GetEditStatesCommand() As IEditStatesCommand
        Function GetCreateQuickMessageCommand() As Messages.ICreateQuickmessageCommand
        Function GetEditPinsCommand() As IEditPinsCommand
        Function GetSelectCategoryGroupCommand() As Common.Commands.ISelectCategoryGroupCommand
        Function GetGetObjectNameCommand() As Common.Commands.IGetObjectNameCommand
        Function GetSelectSymbolCommand() As ISelectSymbolCommand

        Function GetShowRemindingsCommand() As Remindings.IShowRemindingsCommand
        Function GetCreateRemindingCommand() As Remindings.ICreateRemindingCommand

        Function GetGetVisibilitiesCommand() As Common.Commands.IGetVisibilityCommand

        Function GetShowNoteCommand() As Notes.IShowNoteCommand

        ''' <summary>
        ''' The returned interface has no Command suffix, unlike the other Common.Commands types
        ''' used here.
        ''' </summary>
        Function GetSetObjectStateCommand() As Common.Commands.ISetObjectState

        'Customers
        Function GetSelectCustomerCommand() As ISelectCustomerCommand
        ''' <summary>
        ''' The customer members split selection into customer, contact person, project and address,
        ''' each with its own command, so every kind of choice can be requested on its own.
        ''' </summary>
        Function GetSelectCustomerContactCommand() As ISelectCustomerContactPersonCommand
        Function GetSelectCustomerProjectCommand() As ISelectCustomerProjectCommand
        Function GetSelectCustomerAddressCommand() As ISelectCustomerAddressCommand
        ''' <summary>
        ''' This IShowContactInfoCommand comes from an imported namespace. It is a different type
        ''' from the Employments.Commands one that GetShowEmploymentContactInfoCommand returns, so
        ''' keep that qualification.
        ''' </summary>
        Function GetShowCustomerContactInfoCommand() As IShowContactInfoCommand

        'Events and Meetings
        Function GetSearchEventCommand() As ISearchEventCommand
        ''' <summary>
        ''' Events and meetings each get their own search command, and both types come from the
        ''' imported EventManagement.Commands and MeetingManagement.Commands namespaces.
        ''' </summary>
        Function GetSearchMeetingCommand() As ISearchMeetingCommand

        Function GetCreateMeetingCommand() As ICreateMeetingCommand
        Function GetDublicateMeetingCommand() As IDuplicateMeetingCommand
        Function GetCreateExternalMeetingParticipantCommand() As ICreateExternalMeetingParticipantCommand
        Function GetSelectAgendaStateCommand() As ISelectAgendaStateCommand
        Function GetSelectAgendaParentTopCommand() As ISelectAgendaParentTopCommand
        Function GetPrintMeetingCommand() As IPrintMeetingCommand

        Function GetShowAgendaDiagrammCommand() As IShowAgendaDiagramCommand
        'Servicetrips

        Function GetGetGeographyLocationCommand() As IGetGeographyLocationCommand
        ''' <summary>
        ''' This address selection is the general one from Addresses, separate from
        ''' GetSelectCustomerAddressCommand, which returns a customer-specific type.
        ''' </summary>
        Function GetSelectAddressCommand() As Addresses.ISelectAddressCommand


        ''' <summary>
        ''' GetEditMeetingCommand is declared apart from the other meeting members, after the
        ''' service trip group, and still returns the imported IEditMeetingCommand.
        ''' </summary>
        Function GetEditMeetingCommand() As IEditMeetingCommand

        ''' <summary>
        ''' Employees.Commands is a different namespace from the imported
        ''' ViewModels.Employees.Command, which is singular; both are in use.
        ''' </summary>
        Function GetEmploymentVacationSummaryCommand() As Employees.Commands.IGetEmployeeVacationSummaryCommand
        Function GetCreateVacationCommand() As Absences.ICreateVacationCommand

        ''' <summary>
        ''' Keep the Employments.Commands qualification; dropping it would make the name resolve to
        ''' the imported IShowContactInfoCommand that the customer member returns.
        ''' </summary>
        Function GetShowEmploymentContactInfoCommand() As Employments.Commands.IShowContactInfoCommand

        ''' <summary>
        ''' Time entry and report printing use unqualified types taken from the imported
        ''' ProjectTimes and Reports namespaces.
        ''' </summary>
        Function GetEnterTimesCommand() As IEnterTimesCommand
        Function GetPrintReportCommand() As IPrintReportCommand

        'Mails
        Function GetMailInboxClient() As IInboxClient
        ''' <summary>
        ''' Both mail members return mail clients rather than commands, so their results are used as
        ''' inbox and outbox connections rather than executed as actions.
        ''' </summary>
        Function GetMailOutboxClient() As IOutboxClient
        Function GetEditMailServersCommand() As IEditMailServerCommand
        Function GetSendMailCommand() As ISendMailCommand
        Function GetGetMapiFoldersCommand() As IGetMAPIFolderCommand

        'Search
        Function GetSolrotroSearchCommand() As ISolrotroSearchCommand
        ''' <summary>
        ''' This member has the same return type as GetSolrotroSearchCommand, so the type does not
        ''' tell the two results apart; only the member a caller picks does.
        ''' </summary>
        Function GetSaveCommand() As ISolrotroSearchCommand
        Function GetLateSavingCommand() As ILateSavingCommand


        ''' <summary>
        ''' The database connection check is exposed as a command like the others, so callers ask
        ''' the factory for it instead of building it themselves.
        ''' </summary>
        Function GetCheckDatabaseConnectionCommand() As Common.Commands.ICheckDatabaseConnectionCommand

        ''' <summary>
        ''' The roadmap type comes from the imported Roadmaps.Commands namespace.
        ''' </summary>
        Function GetCreateRoadmapCommand() As ICreateRoadmapCommand
    End Interface


End Namespace
