' Creates an external meeting participant record and returns it.
Imports Lorvator.DataModels.HumanResources

Namespace MeetingManagement.Commands
Public Interface ICreateExternalMeetingParticipantCommand
    Function CreateParticipant() as TerminFremdteilnehmer
End Interface
End Namespace
