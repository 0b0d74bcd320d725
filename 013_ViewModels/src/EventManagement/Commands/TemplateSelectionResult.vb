' Carries one Event and four independent Boolean copy flags as public fields, with no logic.
Imports Models.Events

Namespace EventManagement.Commands
    Public Class TemplateSelectionResult
        ''' <summary>
        ''' Square brackets let the reserved word Event serve as both field and type name.
        ''' </summary>
        Public [Event] As [Event]
        Public CopyAgenda As Boolean
        Public CopyDemands As Boolean
        Public CopyEditors As Boolean
        Public CopyFunctions As Boolean
    End Class
End Namespace
