' Prints a customer by id, using a factory that creates Entities contexts.
Imports System
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Interface IPrintCustomerCommand

        Sub PrintCustomer(contextFactory As Func(Of Entities), customerId As Guid)

    End Interface
End Namespace
