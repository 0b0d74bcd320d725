' Contract over TypeAssignment objects, member for member the same as ITypeAssignmentsRepository.
' GetModelAssignments filters by model ids and returns an IList.
Namespace Settlements

    Public Interface ISourceTypesRepository

        Sub Add(ByVal assignment As TypeAssignment)
        Sub Delete(ByVal assignment As TypeAssignment)
        Sub MarkAsChanged(ByVal assignment As TypeAssignment)
        Sub ClearChanges()

        Function GetModelAssignments(ByVal modelIds As IEnumerable(Of Guid)) As IList(Of TypeAssignment)

    End Interface

End Namespace
