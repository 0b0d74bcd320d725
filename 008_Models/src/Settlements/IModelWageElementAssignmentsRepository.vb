' Contract for wage element assignments of settlement models. Changes are queued through Add,
' Delete and MarkAsChanged, and assignments are loaded asynchronously for a set of model ids.
Namespace Settlements

    Public Interface IModelWageElementAssignmentsRepository

        Sub Add(ByVal assignment As ModelWageElementAssignment)
        Sub Delete(ByVal assignment As ModelWageElementAssignment)
        Sub MarkAsChanged(ByVal assignment As ModelWageElementAssignment)
        Sub ClearChanges()

        Function GetAssignmentsAsync(ByVal modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelWageElementAssignment))

    End Interface

End Namespace
