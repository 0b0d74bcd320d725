' Declares add, delete and change marking for wage element assignments, ClearChanges, and
' asynchronous loading of one employment's assignments as a list.
Imports System.Threading.Tasks
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace EmployeesAdministration
Public Interface IWageElementAssignmentsRepository

    Sub Add(ByVal assignment As WageElementAssignment)
    Sub Delete(ByVal Assignment As WageElementAssignment)

    Sub MarkAsChanged(ByVal assignment As WageElementAssignment)

    Sub ClearChanges()

    Function GetAssignmentsAsync(ByVal employentId As Guid) As Task(Of IList(Of WageElementAssignment))

End Interface
End Namespace
