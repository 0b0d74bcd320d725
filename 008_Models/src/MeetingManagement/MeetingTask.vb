Imports HumanResourcesEnums

Namespace MeetingManagement
''' <summary>
''' Plain data holder linking a meeting to a task through GUID keys, with names, a priority and
''' image bytes carried alongside; it has no logic, so properties may be set and read in any order.
''' </summary>
Public Class MeetingTask

#Region "Persistent data"

    ''' <summary>
    ''' The stored keys; EditorUID, CustomerContact and ParentTaskUID may be Nothing.
    ''' </summary>
    Public Property AssignmentUID As Guid
    Public Property MeetingUID As Guid
    Public Property TaskUID As Guid
    Public Property EditorUID As Guid?
    Public Property CustomerContact As Guid?
    Public Property ParentTaskUID As Guid?

#End Region

    Public Property ContextShortname As String
    Public Property ProjectShortname As String
    Public Property TaskName As String

#Region "Additional Information"
    ''' <summary>
    ''' Raw bytes, not checked here; defaults to Nothing until set.
    ''' </summary>
    Public Property StateIcon As Byte()
    Public Property EditorIcon As Byte()
    Public Property CustomerProjectName As String
    Public Property Priority As TaskPrioritäten
#End Region

End Class
End Namespace
