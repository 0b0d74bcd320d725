' Returns a Kundenbetriebe entry for the customer with the given id.
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Interface ISelectCustomerAddressCommand

        Function GetCustomerAddress(customerId As Guid) As Kundenbetriebe

    End Interface
End Namespace
