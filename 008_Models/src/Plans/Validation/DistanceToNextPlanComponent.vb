Namespace Plans.Validation

	''' <summary>
	''' Represents a rule component which checks the distance time between a plan and it's next plan.
	''' </summary>
	Public Structure DistanceToNextPlanComponent
		Implements IPlanRuleComponent
		''' <summary>
		''' Initializes a new instance of <see cref="DistanceToNextPlanComponent"/>.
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
		''' Checks if the component applies to the specified plan
		''' </summary>
		''' <param name="plan">the plan</param>
		''' <param name="planInfo"></param>
		''' <param name="employment">the employment the plan's for</param>
		''' <returns>true if the component applies, false otherwise</returns>
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
			If planInfo Is Nothing Then Throw New ArgumentNullException(NameOf(planInfo))

			' The component does not apply if there is no next plan, if this end or the next start
			' is missing, or if the next plan starts before this one ends. A gap of exactly zero
			' still passes.
			If planInfo.NextPlan Is Nothing OrElse plan.Until Is Nothing OrElse planInfo.NextPlan.From Is Nothing OrElse
					planInfo.NextPlan.From < plan.Until Then Return False
			' Gap in hours between this end and the next start, e.g. end 22:00 and next start
			' 06:00 the following day give 8.
			Dim gapHours = (CType(planInfo.NextPlan.From, Date) - CType(plan.Until, Date)).TotalHours
			Select Case [Operator]
				Case ComponentOperators.Equals
					' Exact Double comparison; a gap of 7 h 59 min is not equal to 8.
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
