' Returns one chosen CustomerAction and takes no input.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectCustomerActionCommand

        Function GetAction() As CustomerAction

    End Interface
End Namespace
