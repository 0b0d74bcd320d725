' Describes one editor assigned to an event, linking assignment, event and employment keys with
' display data and a role.
Namespace Events
Public Class EventEditor
    Public Property AssignmentUID As Guid
    Public Property EventUID As Guid
    Public Property EmploymentUID As Guid

    Public Property BusinessName As String
    Public Property DepartmentName As String
    Public Property Foto As Byte()
    Public Property Nickname As String

    Public Property [Function] As HumanResourcesEnums.Events.Bearbeiterfunktionen


    Public Property Note As String

    ''' <summary>
    ''' Makes a shallow copy, so the clone shares the Foto array with the original.
    ''' </summary>
    Public Function Copy() As EventEditor
        Return Me.MemberwiseClone()
    End Function
End Class
End Namespace
