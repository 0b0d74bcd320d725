' Shows an info popup for the customer with the given id.
Namespace CustomerManagement
    Public Interface IShowCustomerInfoCommand

        Sub ShowInfoPopup(customerId As Guid)

    End Interface
End Namespace
