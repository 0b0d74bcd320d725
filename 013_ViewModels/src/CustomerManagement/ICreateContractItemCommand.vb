' Creates a ContractItem for the contract whose id is passed.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ICreateContractItemCommand

        Function CreateContractArticle(contractId As Guid) As ContractItem

    End Interface
End Namespace
