' Contract for default assignments of settlement models. It reads one assignment by its id, or all
' assignments for a set of model ids. Edits are queued through Add, Delete and MarkAsChanged until
' ClearChanges.
Namespace Settlements

    Public Interface IModelDefaultAssignmentsRepository

        Sub Add(ByVal assignment As ModelDefaultAssignment)
        Sub Delete(ByVal assignment As ModelDefaultAssignment)
        Sub MarkAsChanged(ByVal assignment As ModelDefaultAssignment)
        Sub ClearChanges()

        Function GetAssignment(ByVal assignmentId As Guid) As ModelDefaultAssignment
        Function GetModelAssignments(ByVal modelIds As IEnumerable(Of Guid)) As IEnumerable(Of ModelDefaultAssignment)


    End Interface

End Namespace
