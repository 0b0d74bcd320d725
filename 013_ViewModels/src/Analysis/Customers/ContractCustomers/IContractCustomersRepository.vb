' Queries contract customers that match a ContractCustomerFilter, and exposes contract article and
' state repositories next to the query; the customer unit of work offers the same repository types
' as ContractArticles and States.
Imports System.Collections.Generic
Imports Models.Analysis.ContractCustomers
Imports Models.Common
Imports Models.CustomerManagement

Namespace Analysis.Customers.ContractCustomers
    Public Interface IContractCustomersRepository

        Function GetCustomers(filter As ContractCustomerFilter) As IEnumerable(Of Models.Analysis.ContractCustomers.Customer)

        ReadOnly Property Articles As IContractArticlesRepository
        ReadOnly Property States As IStatesRepository

    End Interface
End Namespace
