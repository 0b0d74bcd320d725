' Read-only repository with twelve getters, each returning an IEnumerable for one entity set:
' contract articles, payments, contracts, contract states, customers, dongles, process articles,
' process payments, processes, serial numbers, warnings and warning types. No member takes a
' filter, so any selection happens on the caller's side.
Imports Models.RechnungsManager

Namespace RechnungsManager
Public Interface IRechnungsManagerRepository

    ''' <summary>
    ''' The return type is IEnumerable, so it may be evaluated lazily; callers that enumerate more
    ''' than once should materialize it first.
    ''' </summary>
    Function GetContractArticles() As IEnumerable(Of ContractArticle)

    Function GetContractPayments() As IEnumerable(Of ContractPayment)

    Function GetContracts() As IEnumerable(Of Contract)

    Function GetContractStates() As IEnumerable(Of ContractState)

    Function GetCustomers() As IEnumerable(Of Customer)

    Function GetDongles() As IEnumerable(Of DongleEntry)

    Function GetProcessArticles() As IEnumerable(Of ProcessArticle)

    Function GetProcessPayments() As IEnumerable(Of ProcessPayment)

    Function GetProcesses() As IEnumerable(Of Process)

    Function GetSerialnumbers() As IEnumerable(Of SerialNumber)

    Function GetWarnings() As IEnumerable(Of Warning)

    Function GetWarningTypes() As IEnumerable(Of WarningType)

End Interface
End Namespace
