' Models a status set for an employee in two shapes. NewPresence is the input, and every field in
' it except EmploymentUID is nullable and may be left unset. Presence is the resulting record,
' which also copies the state's icon, name and short name.
Imports Models.Common

Namespace Employees
''' <summary>
''' Neuer Status, der für einen Mitarbeiter gesetzt werden soll
''' </summary>
Public Class NewPresence

    Public Property EmploymentUID() As Guid
    Public Property EndTime() As DateTime?
    Public Property Note() As String
    Public Property PlannedEnd() As DateTime?
    Public Property PresenceUID() As Guid?
    Public Property StateUID() As Guid?
    Public Property StartTime() As DateTime?

End Class
''' <summary>
''' Status welcher für einen Mitarbeiter gesetzt wurde
''' </summary>
Public Class Presence

    Public Property EmploymentUID() As Guid
    Public Property EndTime() As DateTime?
    Public Property Note() As String
    Public Property PlannedEnd() As DateTime?
    Public Property PresenceUID() As Guid
    Public Property StartTime() As DateTime
    Public Property StateUID() As Guid

    Public Property StateIcon As Byte()
    Public Property StateName As String
    Public Property StateShortname As String

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Starts a new presence at the current local time with a new PresenceUID, while EndTime and
    ''' PlannedEnd stay Nothing.
    ''' </summary>
    Public Sub New(employmentId As Guid, state As State)
        EmploymentUID = employmentId
        PresenceUID = Guid.NewGuid
        StartTime = DateTime.Now
        ' Without a state, StateUID stays Guid.Empty and the display fields stay Nothing.
        If state IsNot Nothing Then
            StateUID = state.StateUID
            StateIcon = state.Icon
            StateName = state.Name
            StateShortname = state.ShortName
        End If
    End Sub

End Class

End Namespace
