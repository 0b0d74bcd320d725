' Hands out an executor that copies meeting data; a component interface supplies this command.
Namespace MeetingManagement.Commands
    Public Interface ICopyMeetingDataCommand
        Function GetCopyMeetingDataExecutor() As CopyMeetingDataExecutor
    End Interface

    Public Interface ICopyMeetingDataCommandComponent

        Function GetCopyMeetingDataCommand() As ICopyMeetingDataCommand

    End Interface
End Namespace
