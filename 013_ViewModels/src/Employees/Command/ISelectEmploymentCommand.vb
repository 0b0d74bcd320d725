' Lets a caller pick one employment or several, hiding the ids passed in and allowing foreign
' employments only when the flag is set. The source type and source id are nullable and default to
' Nothing, which leaves them unset. A component interface supplies the command.
Imports Models.Employees

Namespace Employees.Command
	Public Interface ISelectEmploymentCommand

		Function GetEmployment(hide As IEnumerable(Of Guid), allowForeignEmployment As Boolean, Optional sourceTyp? As EmploymentSourceTyp = Nothing, Optional sourceId? As Guid = Nothing) As Employment

		Function GetEmployments(hide As IEnumerable(Of Guid), allowForeignEmployments As Boolean, Optional sourceTyp? As EmploymentSourceTyp = Nothing, Optional sourceId? As Guid = Nothing) As IEnumerable(Of Employment)


	End Interface

	Public Interface ISelectEmploymentCommandComponent
		Function GetSelectEmploymentCommand() As ISelectEmploymentCommand
	End Interface
End Namespace
