' Sends messages for a set of changed employments asynchronously, returning a task.
Imports Models.EmployeePortal

Namespace EmployeePortal.Commands
	Public Interface ISendEmploymentChangedMessagesCommand

		Function SendMessagesAsync(employments As IEnumerable(Of Employment)) As Task

	End Interface
End Namespace
