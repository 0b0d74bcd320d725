' Carries the values for creating a task action: its id, optional start, end, deadline and
' reminder times, state, text, title, and optional links to customer, project, contact, editor,
' task and type.
Imports System
Imports HumanResourcesEnums

Namespace TaskManagement
Public Class NewActionData

    ''' <summary>
    ''' Not nullable, so it stays Guid.Empty unless set.
    ''' </summary>
    Public Property ActionUID As Guid
    Public Property ActionEnd As Date?
    Public Property ActionStart As Date?
    Public Property Deadline As Date?
    Public Property State As TaskActionStatus
    Public Property Text As String
    Public Property Title As String
    Public Property CustomerUID As Guid?
    Public Property CustomerProjectUID As Guid?
    Public Property CustomerContactPersonUID As Guid?
    ''' <summary>
    ''' L_Employmenet Uid
    ''' </summary>
    Public Property EditorUID As Guid?
    Public Property TaskUID As Guid?
    Public Property RemindAt As Date?
    Public Property RemindLevel As NotificationLevel
    ''' <summary>
    ''' Aufgabentyp
    ''' </summary>
    Public Property TypeUID As Guid?
End Class
End Namespace
