' Carries a selected template and its sub-templates, plus optional editor, deadline, reminder and
' customer Guids and a required project Guid.
Namespace TaskManagement
    Public Class TaskTemplateResult
        Public SelectedTemplate As TaskTemplate
        Public SubTemplates As List(Of TaskTemplate)
        Public EditorUID As Guid?
        Public Deadline As DateTime?
        Public Reminder As DateTime?
        Public CustomerUID As Guid?
        Public CustomerProjectUID As Guid?
        Public ProjectUID As Guid
    End Class
End Namespace
