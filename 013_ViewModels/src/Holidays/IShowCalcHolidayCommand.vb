' Opens the holiday calculation with every input passed in: the existing years, company, employee,
' disability degrees, AnualData, employment and an enum-name service. It returns a Boolean.
Imports Models.Company
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment
Imports ViewModels.Employments
Imports ViewModels.Services

Namespace Holidays
	Public Interface IShowCalcHolidayCommand

		Function ShowCalcHolidays(existingYears As List(Of Integer), firm As Models.Company.Company, employee As Employee, degreesOfDisability As List(Of DegreeOfDisability), anualData As AnualData, employment As Models.EmployeesAdministration.Employment.Employment, enumNameService As IEnumNamesService) As Boolean

	End Interface
End Namespace
