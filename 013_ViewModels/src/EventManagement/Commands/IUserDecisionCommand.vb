' Asks the user whether to delete or keep sub-functions, and whether to remove an employment from
' a plan.
Namespace EventManagement.Commands
	Public Enum DeleteSubFunctionsResults
		Delete
		Keep
    End Enum

    Public Interface IUserDecisionCommand

        Function GetDeleteSubFunctionsResult() As DeleteSubFunctionsResults

        Function GetRemoveEmploymentFromPlanResult() As Boolean

    End Interface
End Namespace
