' Declares mapping one employment Guid to a sequence of comparison Guids.
Namespace Pins
Public Interface IGetEmploymentComparissonIdsCommand
    Function GetEmploymentComparissonIds(ByVal employment As Guid) As IEnumerable(Of Guid)
End Interface
End Namespace
