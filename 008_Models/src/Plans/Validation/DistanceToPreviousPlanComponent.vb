Namespace Plans.Validation

	''' <summary>
	''' Represents a rule component which checks the distance time between a plan and it's previous plan.
	''' </summary>
	Public Structure DistanceToPreviousPlanComponent
		Implements IPlanRuleComponent
		''' <summary>
		''' Initializes a new instance of <see cref="DistanceToPreviousPlanComponent"/>.
		''' </summary>
		''' <param name="hours">the distance in number of hours</param>
		''' <param name="operator">the operator by which the plans weekly working hours will be compared to <paramref name="hours"/></param>
		Public Sub New(hours As Double, [operator] As ComponentOperators)
			Me.Hours = hours
			Me.[Operator] = [operator]
		End Sub


		''' <summary>
		''' Gets or sets the distance in number of hours.
		''' </summary>
		Public Property Hours As Double
		''' <summary>
		''' Gets or sets the operator by which the plans weekly working hours will be compared to <see cref="Hours"/>
		''' </summary>
		Public Property [Operator] As ComponentOperators

		''' <summary>
		''' Determines whether the specified plan is valid
		''' </summary>
		''' <param name="plan">the plan to validate</param>
		''' <param name="planInfo"></param>
		''' <param name="employment">employment info</param>
		''' <returns>true if the plan is valid, false if not</returns>
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
			If planInfo Is Nothing Then Throw New ArgumentNullException(NameOf(planInfo))
			' The component does not apply if there is no previous plan, if this start or the
			' previous end is missing, or if this plan starts before the previous one ends. A gap
			' of exactly zero still passes.
			If planInfo.PreviousPlan Is Nothing OrElse plan.From Is Nothing OrElse planInfo.PreviousPlan.Until Is Nothing OrElse
			   plan.From < planInfo.PreviousPlan.Until Then Return False
			' Rest in hours since the previous plan ended, e.g. previous end 23:00 and this start
			' 07:00 the next day give 8.
			Dim gapHours = (CType(plan.From, Date) - CType(planInfo.PreviousPlan.Until, Date)).TotalHours
			Select Case [Operator]

				Case ComponentOperators.Equals
					' Exact Double comparison; fractional gaps such as 7.5 only match an equal
					' Hours.
					Return Hours = gapHours
				Case ComponentOperators.GreaterThan
					Return gapHours > Hours
				Case ComponentOperators.GreaterThanOrEquals
					Return gapHours >= Hours
				Case ComponentOperators.LessThan
					Return gapHours < Hours
				Case ComponentOperators.LessThanOrEqual
					Return gapHours <= Hours
			End Select
			' An operator outside the five handled values never applies.
			Return False
		End Function

	End Structure

End Namespace
