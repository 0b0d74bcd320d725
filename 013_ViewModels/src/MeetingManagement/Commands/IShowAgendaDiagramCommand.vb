' Declares a sub, ShowDiagramm, that receives a List of MeetingTop and returns nothing.
Imports Models.MeetingManagement

Namespace MeetingManagement.Commands
Public Interface IShowAgendaDiagramCommand

    Sub ShowDiagramm(ByVal tops As List(Of MeetingTop))

End Interface
End Namespace
