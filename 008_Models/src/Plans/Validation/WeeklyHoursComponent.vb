Namespace Plans.Validation

	''' <summary>
	''' Represents a plan rule component which validates plans depending weekly worked hours.
	''' </summary>
	Public Structure WeeklyHoursComponent
		Implements IPlanRuleComponent
		''' <summary>
		''' Initializes a new instance of <see cref="WeeklyHoursComponent"/>.
		''' </summary>
		''' <param name="hours">the limit of weekly hours</param>
		''' <param name="operator">the operator by which the plans weekly working hours will be compared to <paramref name="hours"/></param>
		Public Sub New(hours As Double, [operator] As ComponentOperators)
			Me.Hours = hours
			Me.[Operator] = [operator]
		End Sub


		''' <summary>
		''' Gets or sets the limit of weekly hours.
		''' </summary>
		Public Property Hours As Double
		''' <summary>
		''' Gets or sets the operator by which the plans weekly working hours will be compared to <see cref="Hours"/>
		''' </summary>
		Public Property [Operator] As ComponentOperators

		''' <summary>
		''' Determines whether the specified plan should be validated by this component.
		''' </summary>
		''' <param name="plan">the plan</param>
		''' <param name="planInfo"></param>
		''' <param name="employment">the plans employment</param>
		''' <returns>true if the comonenent should validate the plan, false if not</returns>
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			' Only planInfo is read here, so plan and employment may be Nothing without an error.
			If planInfo Is Nothing Then Throw New ArgumentNullException(NameOf(planInfo))
			' WeeklyWorkedHours stands on the left, so GreaterThan means the week exceeds the
			' limit: 42 against Hours 40 applies, 40 does not.
			Select Case [Operator]
				Case ComponentOperators.Equals
					' Exact Double comparison; summed fractional hours can miss an equal limit by
					' a rounding difference.
					Return planInfo.WeeklyWorkedHours = Hours
				Case ComponentOperators.GreaterThan
					Return planInfo.WeeklyWorkedHours > Hours
				Case ComponentOperators.GreaterThanOrEquals
					Return planInfo.WeeklyWorkedHours >= Hours
				Case ComponentOperators.LessThan
					Return planInfo.WeeklyWorkedHours < Hours
				Case ComponentOperators.LessThanOrEqual
					Return planInfo.WeeklyWorkedHours <= Hours
			End Select
			' An operator outside the five handled values never applies.
			Return False
		End Function

	End Structure

End Namespace
