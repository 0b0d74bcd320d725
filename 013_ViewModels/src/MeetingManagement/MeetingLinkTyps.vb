' Names what a meeting can be linked to: a customer project, a sprint, a team, or nothing.
Imports ViewModels.Common.Commands
Imports ViewModels.CustomerManagement.Commands
Imports ViewModels.Documents
Imports ViewModels.Documents.Commands
Imports ViewModels.Employees.Command
Imports ViewModels.LocationManagement
Imports ViewModels.Mails.Commands
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Plans.Commands

Namespace MeetingManagement
    Public Enum MeetingLinkTyps
        CustomerProject
        Sprint
        Team
        ''' <summary>
        ''' None is pinned to 99, apart from the other values, which take 0, 1 and 2 in order.
        ''' </summary>
        None = 99
    End Enum

End namespace
