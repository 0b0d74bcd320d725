' Exposes the contact info command to components that need it.
Namespace CustomerManagement
    Public Interface IShowContactInfoCommandComponent

        Function GetShowCustomerContactInfoCommand() As IShowContactInfoCommand

    End Interface
End Namespace
