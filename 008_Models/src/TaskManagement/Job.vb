' Holds one job's identity, action counts, start, end and deadline dates, kind and title, together
' with flattened customer, editor, type and state fields such as names, short names and icon
' bytes. CopyFrom lets an existing instance take over another job's values in place.
Namespace TaskManagement
Public Class Job

    Public Property JobUID As Guid
    Public Property Actions As Integer
    Public Property ActionsInProgress As Integer
    Public Property Deadline As DateTime?
    Public Property JobEnd As DateTime?
    Public Property JobStart As DateTime?
    Public Property Kind As HumanResourcesEnums.TaskArten
    Public Property Title As String

    'Customer Mapping
    Public Property CustomerUID As Guid?
    Public Property CustomerName As String
    Public Property EditorUID As Guid?

    'Type Mapping
    Public Property TypeUID As Guid?
    Public Property TypeIcon As Byte()
    Public Property TypeName As String
    Public Property TypeShortname As String

    'State Mapping
    Public Property StateUID As Guid?
    Public Property StateIcon As Byte()
    Public Property StateName As String
    Public Property StateShortname As String

    ''' <summary>
    ''' Overwrites every property except Actions and ActionsInProgress, which keep their current
    ''' values. The icon byte arrays are assigned by reference, so both jobs then share the same
    ''' arrays. A Nothing argument throws when the With block reads its first member.
    ''' </summary>
    Sub CopyFrom(ByVal job As Job)
        With job
            Me.CustomerName = .CustomerName
            Me.CustomerUID = .CustomerUID
            Me.Deadline = .Deadline
            Me.EditorUID = .EditorUID
            Me.JobEnd = .JobEnd
            Me.JobStart = .JobStart
            Me.JobUID = .JobUID
            Me.Kind = .Kind
            Me.StateIcon = .StateIcon
            Me.StateName = .StateName
            Me.StateShortname = .StateShortname
            Me.StateUID = .StateUID
            Me.Title = .Title
            Me.TypeIcon = .TypeIcon
            Me.TypeName = .TypeName
            Me.TypeShortname = .TypeShortname
            Me.TypeUID = .TypeUID
        End With
    End Sub

End Class
End Namespace
