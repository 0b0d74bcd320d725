' Chooses an editor employment for a project, with an optional customer project id.
Imports Models.TaskManagement

Namespace Tasks
    Public Interface ISelectEditorCommand
        Function SelectEditor(projectId As Guid, Optional customerProjectUID As Guid? = Nothing) As Employment
    End Interface
End Namespace
