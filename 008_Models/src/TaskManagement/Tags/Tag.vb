' Holds a tag's identity, optional parent and root links, display data and assigned task ids.
Namespace TaskManagement.Tags
Public Class Tag
    Public Property Id As Guid
    Public Property ParentId As Guid?
    Public Property RootId As Guid?
    Public Property Titel As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property Color As Integer
    ''' <summary>
    ''' Defaults to an empty array rather than Nothing.
    ''' </summary>
    Public Property AssignedTaskIds As IEnumerable(Of Guid) = New Guid(-1) {}
    Public Property IsDeleted As Boolean
End Class
End Namespace
