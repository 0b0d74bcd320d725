' Exposes the contact person selection command to components that need it.
Namespace CustomerManagement
    Public Interface ISelectCustomerContactPersonCommandComponent

        Function GetSelectCustomerContactPersonCommand() As ISelectCustomerContactPersonCommand

    End Interface
End Namespace
