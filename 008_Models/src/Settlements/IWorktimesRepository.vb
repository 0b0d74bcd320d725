' Read-only contract that returns one Worktime by its Guid.
Namespace Settlements

    Public Interface IWorktimesRepository

        Function GetWorktime(ByVal id As Guid) As Worktime


    End Interface

End Namespace
