' Finds an employment asynchronously from business, department, activity and workplace ids.
Namespace Employees.Commands
	Public Interface ISelectEmploymentByAssignmentCommand
		Function GetEmployment(businessId As Guid, departmentId As Guid, activityId As Guid, workplaceId As Guid) As Task(Of Models.Employees.Employment)
	End Interface
End Namespace
