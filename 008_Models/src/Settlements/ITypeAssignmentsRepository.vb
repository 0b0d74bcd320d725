' Contract for type assignments of settlement models. It offers queued Add, Delete and
' MarkAsChanged, plus ClearChanges and a lookup by a set of model ids.
Namespace Settlements

    Public Interface ITypeAssignmentsRepository

        Sub Add(ByVal assignment As TypeAssignment)
        Sub Delete(ByVal assignment As TypeAssignment)
        Sub MarkAsChanged(ByVal assignment As TypeAssignment)
        Sub ClearChanges()

        Function GetModelAssignments(ByVal modelIds As IEnumerable(Of Guid)) As IList(Of TypeAssignment)

    End Interface

End Namespace
