' Declares wage element selection that excludes the given ids, and wage element editing with a
' Boolean outcome.
Namespace WageElements.Commands
Public Interface ISelectWageElementsCommand
    Function GetWageElements(exclude As IEnumerable(Of Guid)) As IList(Of Models.EmployeesAdministration.WageElement)
End Interface

Public Interface IEditWageElementsCommand
    Function EditWageElements() As Boolean
End Interface
End Namespace
