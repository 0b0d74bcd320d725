' Holds a resource's id, its parent's id and its display name.
Namespace Solrotro.Tasks
Public Class Resource
    Public Property ResourceId As Guid
    Public Property ParentId As Guid
    Public Property Name As String

End Class
End Namespace
