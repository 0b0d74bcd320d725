' Public fields, not properties: an optional deadline and customer ids, plus a required project
' id.
Namespace TaskManagement
    Public Class TemplatePreparations
        Public Deadline As Date?
        Public CustomerUID As Guid?
        Public CustomerProjectUID As Guid?

        Public ProjectUID As Guid


    End Class
End Namespace
