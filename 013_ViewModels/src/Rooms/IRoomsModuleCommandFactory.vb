' Collects the command interfaces the rooms module draws from other modules, such as customer
' management, documents, notes, tasks and reports, alongside its own reservation commands from
' Rooms.Commands. Each member is a getter that takes no arguments and returns one command
' interface. The getters are grouped by the area they serve.
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Documents.Commands
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.Notes
Imports ViewModels.Tasks
Imports ViewModels.TaskManagement
Imports ViewModels.Solrotro

Namespace Rooms
    Public Interface IRoomsModuleCommandFactory
        ''' <summary>
        ''' Commands to edit categories, groups, states and types, and to select a category group.
        ''' </summary>
        Function GetEditCategoriesCommand() As IEditCategoriesCommand
        Function GetEditGroupsCommand() As IEditGroupsCommand
        Function GetEditStatesCommand() As IEditStatesCommand
        Function GetEditTypesCommand() As IEditTypesCommand
        Function GetSelectCategoryGroupCommand() As ISelectCategoryGroupCommand


        ''' <summary>
        ''' Customer-side selections, all typed from the CustomerManagement namespace: contact
        ''' person, customer, address and project.
        ''' </summary>
        Function GetSelectContactCommand() As CustomerManagement.ISelectCustomerContactPersonCommand
        Function GetSelectCustomerCommand() As CustomerManagement.ISelectCustomerCommand
        Function GetSelectCustomerAddressCommand() As CustomerManagement.ISelectCustomerAddressCommand
        Function GetSelectCustomerProjectCommand() As CustomerManagement.ISelectCustomerProjectCommand


        ''' <summary>
        ''' Commands for documents and folders, including the SmartDocx viewer from the Documents
        ''' namespace.
        ''' </summary>
        Function GetAddDocumentCommand() As IAddDocumentsCommand
        Function GetCreateDocumentCommand() As ICreateDocumentCommand
        Function GetGetAttachmentLinkFolderCommand() As IGetAttachmentLinkFolderCommand
        Function GetGetBaseFolderCommand() As IGetBaseFoldersCommand
        Function GetViewSmartDocxCommand() As Documents.IViewSmartDocxCommand


        ''' <summary>
        ''' Lookups for object names, employments, teams, events and meetings. The event and meeting
        ''' getters return search commands. GetGetEmployeeCommand returns the IGetEmploymentCommand
        ''' declared in Employees, which inherits ICommand.
        ''' </summary>
        Function GetGetObjectNameCommand() As IGetObjectNameCommand
        Function GetGetEmployeeCommand() As Employees.IGetEmploymentCommand
        Function GetSelectEmploymentCommand() As Employees.Command.ISelectEmploymentCommand
        Function GetSelectTeamCommand() As Organization.Commands.ISelectTeamCommand
        Function GetSelectEventCommand() As EventManagement.Commands.ISearchEventCommand
        Function GetSelectMeetingCommand() As MeetingManagement.Commands.ISearchMeetingCommand

        ''' <summary>
        ''' Note commands for creating, editing, printing, choosing a parent note and switching a
        ''' note's link.
        ''' </summary>
        Function GetCreateNoteCommand() As Notes.ICreateNoteCommand
        Function GetEditNoteCommand() As Notes.IEditNoteCommand
        Function GetPrintNoteCommand() As Notes.IPrintNoteCommand
        Function GetSelectParentNoteCommand() As Notes.ISelectParentNoteCommand
        Function GetSwitchNoteLinkCommand() As Notes.ISwitchNoteLinkCommand

        ''' <summary>
        ''' RTF text commands for editing, fetching templates, and loading from or saving to files.
        ''' </summary>
        Function GetEditRtfCommand() As IEditRtfTextCommand
        Function GetGetRtfTemplatesCommand() As IGetRtfTemplatesCommand
        Function GetLoadRtfCommand() As ILoadRtfFromFileCommand
        Function GetSaveRtfCommand() As ISaveRtfToFileCommand

        ''' <summary>
        ''' The rooms module's own commands from Rooms.Commands: resolving link names, selecting a
        ''' room or seating plan, and creating or editing reservations.
        ''' </summary>
        Function GetResolveReservationLinkNamesCommand() As Commands.IResolveReservationLinkNamesCommand
        Function GetSelectRoomCommand() As Commands.ISelectRoomCommand
        Function GetSelectSeatingPlanCommand() As Commands.ISelectSeatingPlanCommand
        Function GetReservationCommand() As Commands.IReservationCommand


        ''' <summary>
        ''' Task commands drawn from Tasks, TaskManagement and Solrotro. GetSelectTaskFolderCommand
        ''' returns ISelectProjectCommand.
        ''' </summary>
        Function GetCreateTaskCommand() As ICreateTaskCommand
        Function GetCreateTaskTicketCommand() As IGenerateTaskTicketCommand
        Function GetEditTaskCommand() As IEditTaskCommand
        Function GetSelectContextCommand() As ISelectContextCommand
        Function GetSelectSprintCommand() As Solrotro.ISelectSprintCommand
        Function GetSelectTaskCommand() As TaskManagement.ISelectTaskCommand
        Function GetSelectTaskFolderCommand() As ISelectProjectCommand
        Function GetPrintTaskCommand() As Tasks.IPrintTaskCommand


        ''' <summary>
        ''' Report printing is taken from the Reports namespace.
        ''' </summary>
        Function GetPrintReportCommand() As Reports.IPrintReportCommand
    End Interface
End Namespace
