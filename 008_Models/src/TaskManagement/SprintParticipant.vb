' Describes one sprint participant: its sprint and employment ids, employment name and image
' bytes, function text, participant type and sort position.
Imports HumanResourcesEnums
Namespace TaskManagement
Public Class SprintParticipant

    Public Property ParticipantUID As Guid
    Public Property SprintUID As Guid
    Public Property EmploymentUID As Guid
    Public Property EmploymentName As String
    Public Property EmploymentImage As Byte()
    Public Property [Function] As String
    Public Property Typ As SprintTeilnehmerTypen
    Public Property SortId As Int32

End Class
End Namespace
