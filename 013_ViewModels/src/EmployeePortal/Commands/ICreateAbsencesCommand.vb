' Builds new absence records for an employment, given a set of holiday dates.
Imports Models.EmployeePortal

Namespace EmployeePortal.Commands
	Public Interface ICreateAbsencesCommand

		Function GetNewAbsences(employmentUID As Guid, holidays As IEnumerable(Of Date)) As IEnumerable(Of Absence)

	End Interface
End Namespace
