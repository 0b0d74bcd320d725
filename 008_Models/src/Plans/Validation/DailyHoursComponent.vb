Namespace Plans.Validation
	''' <summary>
	''' Matches a plan on its own hours, optionally without its break.
	''' </summary>
	Public Structure DailyHoursComponent
		Implements IPlanRuleComponent
		Public Sub New(hours As Double, [operator] As ComponentOperators, subtractBreak As Boolean)
			Me.Hours = hours
			Me.[Operator] = [operator]
			Me.SubtractBreak = subtractBreak
		End Sub
		Public Property Hours As Double

		Public Property [Operator] As ComponentOperators

		Public Property SubtractBreak As Boolean

		''' <summary>
		''' Checks if the component applies to the specified plan
		''' </summary>
		''' <param name="plan">the plan</param>
		''' <param name="planInfo"></param>
		''' <param name="employment">the employment the plan's for</param>
		''' <returns>true if the component applies, false otherwise</returns>
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
			' With SubtractBreak the break is taken off first, e.g. Hours 8.5 and Break 0.5 give
			' 8.
			Dim planHours = If(SubtractBreak, plan.Hours - plan.Break, plan.Hours)
			Select Case [Operator]
				Case ComponentOperators.Equals
					' Exact Double comparison, so a value like 7.9999 from rounding does not equal
					' 8.
					Return planHours = Me.Hours
				Case ComponentOperators.GreaterThan
					Return planHours > Me.Hours
				Case ComponentOperators.GreaterThanOrEquals
					Return planHours >= Me.Hours
				Case ComponentOperators.LessThan
					Return planHours < Me.Hours
				Case ComponentOperators.LessThanOrEqual
					Return planHours <= Me.Hours
			End Select
			' An operator outside the five handled values never applies.
			Return False
		End Function
	End Structure
End Namespace
