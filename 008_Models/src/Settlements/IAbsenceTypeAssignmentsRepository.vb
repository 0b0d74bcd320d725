' Contract for absence type assignments. Add, Delete and MarkAsChanged record pending edits,
' ClearChanges drops them, and lookups filter by a set of settlement model ids.
Imports Models.Settlements

Namespace Settlements

    Public Interface IAbsenceTypeAssignmentsRepository

        Sub Add(ByVal assignment As AbsenceTypeAssignment)
        Sub Delete(ByVal assignment As AbsenceTypeAssignment)
        Sub MarkAsChanged(ByVal assignment As AbsenceTypeAssignment)

        Function GetModelAbsenceTypeAssignments(ByVal modelIds As IEnumerable(Of Guid)) As IEnumerable(Of AbsenceTypeAssignment)

        Sub ClearChanges()

    End Interface

End Namespace
