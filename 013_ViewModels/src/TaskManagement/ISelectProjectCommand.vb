' Chooses a task folder as a project, either for an employment id or from a given list of folders.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ISelectProjectCommand
        Function SelectProject(employmentUID As Guid) As TaskFolder
        Function SelectProject(projects As IEnumerable(Of TaskFolder)) As TaskFolder
    End Interface
End Namespace
