' Lets a user select an event template and returns the template selection result.
Imports Models.Events
Imports Models.IO.Transactions

Namespace EventManagement.Commands
    Public Interface ISelectEventTemplateCommand

#Region "Methods"

        Function SelectTemplate() As TemplateSelectionResult

#End Region

    End Interface
End Namespace
