' Lightweight project row returned by IListProjectsRepository.GetEmploymentProjects, carrying a
' Guid, an Integer id and a title.
Imports HumanResourcesEnums
Imports System.Linq.Expressions
Imports ExtensionMethods

Namespace CustomerManagement
    Partial Public Class ListProject
        Public Property UniqueId As Guid
        Public Property Id As Integer
        Public Property Title As String

    End Class
End Namespace
