' Declares add, delete and change marking for wage elements, ClearChanges, and asynchronous
' loading of elements. The load can be filtered by a Sichtbarkeitslevel that defaults to Nothing.
Imports System.Threading.Tasks
Imports System.Linq.Expressions
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace EmployeesAdministration
Public Interface IWageElementsRepository

    Sub Add(ByVal element As WageElement)
    Sub Delete(ByVal element As WageElement)

    Sub MarkAsChanged(ByVal element As WageElement)

    Sub ClearChanges()

    Function GetWageElementsAsync(Optional ByVal visibilityLevel As Sichtbarkeitslevel = Nothing) As Task(Of IList(Of WageElement))

End Interface
End Namespace
