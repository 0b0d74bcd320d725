' Loads one employment by id; the command interface is declared partial, and a component interface
' hands it out.
Namespace Employees
	Partial Public Interface IGetEmploymentCommand

		Function GetEmployment(Id As Guid) As Models.Employees.Employment

	End Interface

	Public Interface IGetEmploymentCommandComponent
		Function GetGetEmploymentCommand() As IGetEmploymentCommand

	End Interface

End Namespace
