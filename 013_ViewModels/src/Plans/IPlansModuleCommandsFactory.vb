' Gathers five command getters for the plans module: event search, employment selection, full
' assignment selection, plan overlaps and plan employment search. Consumers take everything from
' this one factory instead of holding each command type.
Imports ViewModels.Assignments.Commands
Imports ViewModels.Employees.Command
Imports ViewModels.EventManagement.Commands
Imports ViewModels.Plans.Commands

Namespace Plans
Public Interface IPlansModuleCommandsFactory

    Function GetSelectEventCommand() As ISearchEventCommand

    Function GetSelectEmploymentCommand() As ISelectEmploymentCommand

    Function GetSelectFullAssignmentCommand() As ISelectFullAssignmentCommand

    ''' <summary>
    ''' The doubled Get in the name comes from prefixing the command type
    ''' IGetPlanOverlappingsCommand with Get.
    ''' </summary>
    Function GetGetPlanOverlappingsCommand() As IGetPlanOverlappingsCommand

    Function GetSearchPlanEmploymentCommand() As ISearchPlanEmploymentCommand

End Interface
End Namespace
