' Declares pickers for a sprint, either unconstrained or from given candidates, and for a task
' template built from TemplatePreparations. This ISelectSprintCommand is a separate type from the
' one in Solrotro.
Imports Models.Solrotro.Tasks
Imports Models.TaskManagement

Namespace Tasks
    Public Interface ISelectSprintCommand
        Function GetSprint() As Sprint
        Function GetSprint(sprints As IEnumerable(Of Sprint)) As Sprint
    End Interface

    Public Interface ISelectTaskTemplateCommand
        Function GetTaskTemplate(preparations As TemplatePreparations) As TaskTemplateResult
    End Interface
End Namespace
