' Holds one tag assignment with the tag's Guid, name and integer color.
Namespace TaskManagement
    Public Class TaskTagAssignment
        Property AssignmentUID As Guid
        Property TagUID As Guid
        Property TagName As String
        Property TagColor As Integer
    End Class
End Namespace
