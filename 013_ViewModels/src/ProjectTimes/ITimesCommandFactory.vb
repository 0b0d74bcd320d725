' Collects seven commands used in time entry: assignment selection, push notifications, event
' search, the period-end-closing edit check, worktime editing, worktime state and report printing.
' Every return type is written fully qualified under ViewModels, so this file needs no Imports.
Namespace ProjectTimes
Public Interface ITimesCommandFactory

    Function GetSelectAssignmentsCommand() As ViewModels.Assignments.Commands.ISelectFullAssignmentCommand

    ''' <summary>
    ''' The getter is named a service, but it returns the IPushNotificationCommand interface.
    ''' </summary>
    Function GetPushNotificationsService() As ViewModels.PushNotifications.IPushNotificationCommand

    Function GetSelectEventCommand() As ViewModels.EventManagement.Commands.ISearchEventCommand

    ''' <summary>
    ''' Returns the parameterless check declared in IUserCanEditPeriodEndClosingsCommand.
    ''' </summary>
    Function GetUserCanEditPeriodEndClosingCommand() As ViewModels.PeriodEndClosing.Commands.IUserCanEditPeriodEndClosingsCommand

    Function GetEditWorktimeCommand() As ViewModels.Worktimes.Commands.IEditWorktimeCommand

    Function GetWorktimeStateCommand() As ViewModels.Worktimes.Commands.IWorktimeStateCommand

    ''' <summary>
    ''' Returns the same IPrintReportCommand type that IPrintReportCommandComponent provides.
    ''' </summary>
    Function GetPrintReportCommand() As ViewModels.Reports.IPrintReportCommand

End Interface
End Namespace
