' Adds, deletes and marks presences as changed, with separate calls to clear or save those
' changes; presences are read by id or per employment.
Imports Models.Employees

Namespace Employees.DataAccess
	Public Interface IPresencesRepository

		Sub Add(presence As Presence)

		Sub Delete(presence As Presence)

		Sub MarkAsChanged(presence As Presence)

		Sub ClearChanges()

		Sub SaveChanges()

		Function GetPresence(id As Guid) As Presence

		Function GetCurrentPresence(employmentId As Guid) As Presence

	End Interface
End Namespace
