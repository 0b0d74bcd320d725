' Edits the process sets of the customer with the given id.
Namespace CustomerManagement
    Public Interface IEditProcessSetsCommand

        Function EditSets(customerId As Guid) As Boolean

    End Interface
End Namespace
