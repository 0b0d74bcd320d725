' Holds one meeting participant with its status, type, display data for the linked item, and
' department and factory details. Clone produces a copy of it.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class Participant

    Public Property ParticipantUID As Guid
    Public Property MeetingUID As Guid

    Public Property [Function] As String
    Public Property NumberOfTasks As Integer
    Public Property State As TerminTeilnahmeStatus
    Public Property EmailAddress As String
    Public Property SortId As Integer

    Public Property ParticipationType As TeilnehmerTypen
    Public Property Type As ParticipantType

    Public Property TypeItemUID As Guid
    Public Property TypeItemName As String
    Public Property TypeItemShortName As String
    Public Property TypeItemFoto As Byte()

    Public Property Gender As Boolean
    Public Property EmployeeCategory As MitarbeiterKategorie
    Public Property DepartmentName As String
    Public Property DepartmentColor As Integer
    Public Property FactoryName As String
    Public Property FactoryColor As Integer

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, so the clone shares the same TypeItemFoto byte array,
    ''' and changing those bytes through one object also changes them for the other.
    ''' </summary>
    Public Function Clone() As Participant
        Return CType(MemberwiseClone(), Participant)
    End Function

End Class
End Namespace
