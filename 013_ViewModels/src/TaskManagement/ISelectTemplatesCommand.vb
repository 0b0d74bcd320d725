' Picks templates from the given preparations, returning a list of multi-select results.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ISelectTemplatesCommand
        Function GetTemplates(presets As TemplatePreparations) As IList(Of TemplateMultiSelectResult)
    End Interface
End Namespace
