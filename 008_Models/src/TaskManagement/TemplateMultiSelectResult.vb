' A tree-shaped result: each node holds a task template, its actions, optional customer, editor,
' deadline and reminder values, a required project id and nested ChildTemplates.
Namespace TaskManagement
    Public Class TemplateMultiSelectResult

        Public Property [Actions] As IList(Of TaskTemplateAction)
        Public Property ChildTemplates As IList(Of TemplateMultiSelectResult)

        Public Property [Template] As TaskTemplate
        Public Property CustomerUID As Guid?
        Public Property CustomerProjectUID As Guid?
        Public Property Deadline As Date?
        Public Property EditorUID As Guid?
        Public Property ProjectUID As Guid
        Public Property Reminder As Date?


    End Class
End Namespace
