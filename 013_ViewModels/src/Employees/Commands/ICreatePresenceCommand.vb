' Creates a presence from new presence data and reports the result as a Boolean.
Imports Models.Employees

Namespace Employees.Commands
	Public Interface ICreatePresenceCommand
		Function CreatePresence(data As NewPresence) As Boolean
	End Interface
End Namespace
