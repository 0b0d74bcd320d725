' Plain data holder for one top of a meeting, identified by TopUID, linked to its meeting by
' MeetingUID and to another top by ParentUID, with ordering through SortId.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class MeetingTop

    Public Property MeetingUID As Guid
    Public Property TopUID As Guid
    Public Property ParentUID As Guid

    Public Property CreatedAt As Date
    Public Property CreatorUID As Guid
    Public Property Color As Integer
    Public Property Comment As String
    Public Property Priority As Integer
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property State As TerminAgendaStatus
    Public Property Text As String
    Public Property Title As String

End Class
End Namespace
