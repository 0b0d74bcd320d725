' Declares a component that supplies an IGenerateTaskTicketCommand instance.
Namespace Tasks
    Public Interface IGenerateTaskTicketCommandComponent
        Function GetGenerateTaskTicketCommand() As IGenerateTaskTicketCommand
    End Interface
End Namespace
