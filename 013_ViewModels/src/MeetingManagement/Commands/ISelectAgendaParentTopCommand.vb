' Declares picking a parent MeetingTop from an agenda sequence, given the Guid of the top
' currently selected.
Imports Models.MeetingManagement

Namespace MeetingManagement.Commands
Public Interface ISelectAgendaParentTopCommand

    Function SelectParentTop(ByVal agenda As IEnumerable(Of MeetingTop), ByVal selectedTopId As Guid) As MeetingTop

End Interface
End Namespace
