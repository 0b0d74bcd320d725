' Builds a vacation summary for an employment, either for a whole calendar year or for an explicit
' date range.
Imports Models.Employees

Namespace Employees.Commands
	Public Interface IGetEmployeeVacationSummaryCommand
		Function GetYearVacationSummary(employmentId As Guid, year As Integer) As VacationSummary

		Function GetPeriodVacationSummary(employmentId As Guid, from As Date, until As Date) As VacationSummary
	End Interface
End Namespace
