' Declares the contract repository, read per customer, and a query-only list of process articles.
' It also declares the SQL server repository, which reads servers by system ids and deletes
' several at once through DeleteRange.
Namespace CustomerManagement

    Public Interface IContractsRepository
        Sub Add(contract As Contract)
        Sub Delete(contract As Contract)
        Sub MarkAsChanged(contract As Contract)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetContract(id As Guid) As Contract
        ''' <summary>
        ''' Contracts are listed for one customer id; their items come from
        ''' IContractItemsRepository.GetItemsInContracts.
        ''' </summary>
        Function GetCustomerContracts(customerId As Guid) As IEnumerable(Of Contract)

    End Interface

    Public Interface IProcessArticlesListRepository

        Function GetArticles() As IEnumerable(Of ProcessArticle)

    End Interface

    Public Interface ISqlServersRepository
        Sub Add(sqlServer As CustomerSqlServer)
        Sub Delete(sqlServer As CustomerSqlServer)
        Sub DeleteRange(servers As IEnumerable(Of CustomerSqlServer))
        Sub MarkAsChanged(sqlServer As CustomerSqlServer)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetSqlServer(id As Guid) As CustomerSqlServer
        Function GetSqlServers(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSqlServer)

    End Interface

End Namespace
