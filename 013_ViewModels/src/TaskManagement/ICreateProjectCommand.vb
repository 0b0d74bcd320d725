' Creates a project either without input or from preset data, returning a task folder.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ICreateProjectCommand
        Function CreateProject() As TaskFolder
        Function CreateProject(data As NewProjectData) As TaskFolder
    End Interface
End Namespace
