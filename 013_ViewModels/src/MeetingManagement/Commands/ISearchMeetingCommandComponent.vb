' Exposes one getter that gives callers an ISearchMeetingCommand instance.
Namespace MeetingManagement.Commands
Public Interface ISearchMeetingCommandComponent

    Function GetSearchMeetingCommand() As ISearchMeetingCommand

End Interface
End Namespace
