' Declares choosing one status pair from the given candidates; the result has the same
' NameValuePair of TerminAgendaStatus type as each candidate.
Imports Models.Common

Namespace MeetingManagement.Commands
Public Interface ISelectAgendaStateCommand

    Function GetState(ByVal states As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.TerminAgendaStatus))) As NameValuePair(Of HumanResourcesEnums.TerminAgendaStatus)

End Interface
End Namespace
