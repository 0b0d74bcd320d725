' Shows the ratings that belong to the employment with the given id.
Namespace Employments.Commands
	Public Interface IShowEmploymentRatingsCommand
		Sub ShowRatings(employmentUID As Guid)
	End Interface
End Namespace
