Namespace Plans.Validation
	Public Structure AgeComponent
		Implements IPlanRuleComponent
		Public Sub New(age As Integer, [operator] As ComponentOperators)
			Me.Age = age
			Me.[Operator] = [operator]
		End Sub
		Public Property Age As Integer

		Public Property [Operator] As ComponentOperators

		''' <summary>
		''' Checks if the component applies to the specified plan for the given employment
		''' </summary>
		''' <param name="plan">the plan</param>
		''' <param name="planInfo"></param>
		''' <param name="employment">the employment</param>
		''' <returns>true if the component applies for the plan, false otherwise</returns>
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			' A missing employment or unknown age gives no match instead of an exception, unlike
			' the components that throw on a missing argument.
			If employment Is Nothing OrElse Not employment.Age.HasValue Then Return False
			Select Case [Operator]
				Case Plans.Validation.ComponentOperators.Equals
					Return employment.Age.Value = Age
				Case Plans.Validation.ComponentOperators.GreaterThan
					' Strict comparison: GreaterThan 17 matches ages 18 and up, the same as
					' GreaterThanOrEquals 18.
					Return employment.Age.Value > Age
				Case Plans.Validation.ComponentOperators.GreaterThanOrEquals
					Return employment.Age.Value >= Age
				Case Plans.Validation.ComponentOperators.LessThan
					Return employment.Age.Value < Age
				Case Plans.Validation.ComponentOperators.LessThanOrEqual
					Return employment.Age.Value <= Age
			End Select
			' An operator outside the five handled values never applies.
			Return False
		End Function

	End Structure
End Namespace
