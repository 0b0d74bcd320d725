' Picks an employee role, given the ids of roles already assigned.
Imports Models.Employments

Namespace Employments.Commands
	Public Interface ISelectEmployeeRoleCommand

		Function GetRole(currentlyAssigned As IEnumerable(Of Guid)) As EmployeeRole

	End Interface
End Namespace
