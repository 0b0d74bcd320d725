' Declares change marking, ClearChanges and SaveChanges for portal employments, with lookups by a
' single id or a list of ids.
Imports System.Linq.Expressions

Namespace EmployeePortal
Public Interface IEmploymentsRepository
    Sub MarkAsChanged(ByVal employment As Employment)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployment(ByVal id As Guid) As Employment
    Function GetEmployments(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of Employment)
End Interface
End Namespace
