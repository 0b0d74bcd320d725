' Carries a new project's id, optional parent and root ids, and name.
Imports System
Namespace TaskManagement
Public Class NewProjectData
    Public ProjectUID As Guid
    Public ParentProjectUID As Guid?
    Public RootProjectUID As Guid?
    Public Name As String
End Class
End Namespace
