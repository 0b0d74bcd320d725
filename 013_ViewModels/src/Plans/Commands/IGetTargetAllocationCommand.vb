' Declares getting a business's target allocations for one day as an IList of DayTargetAllocation.
Namespace Plans.Commands
Public Interface IGetTargetAllocationCommand

    Function GetTargetAllocation(ByVal business As Guid, ByVal day As Date) As IList(Of DayTargetAllocation)

End Interface
End Namespace
