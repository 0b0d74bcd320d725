' Declares loading contracts for a set of employment ids.
Namespace Employees
Public Interface IContractsRepository

    Function GetContracts(ByVal employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Contract)

End Interface
End Namespace
