' Carries optional editor and free-text criteria for a task search.
Namespace TaskManagement.Search
Public Structure SearchTaskParameters
    Public Property EditorId As Guid?
    Public Property SearchText As String
End Structure
End Namespace
