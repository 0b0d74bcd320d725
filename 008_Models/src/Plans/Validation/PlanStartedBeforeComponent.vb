' A rule component that applies to plans starting earlier in the day than a set time.
Namespace Plans.Validation
	Public Structure PlanStartedBeforeComponent
		Implements IPlanRuleComponent
		Public Sub New(time As TimeSpan)
			Me.Time = time
		End Sub
		Public Property Time As TimeSpan
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
			If Not plan.From.HasValue Then Return False
			' Only the time of day is compared and the date is ignored: with Time 06:00, a 05:30
			' start applies but a start at exactly 06:00 does not.
			Return plan.From.Value.TimeOfDay < Me.Time
		End Function
	End Structure
End Namespace
