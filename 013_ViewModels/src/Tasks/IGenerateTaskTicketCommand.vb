' Declares a command returning a ticket id string from an employment id and an integer.
Namespace Tasks
    Public Interface IGenerateTaskTicketCommand
        Function GetNewTicketID(employmentUID As Guid, taskCountAdd As Integer) As String
    End Interface
End Namespace
