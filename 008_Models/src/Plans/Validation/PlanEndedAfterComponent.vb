Namespace Plans.Validation
	Public Structure PlanEndedAfterComponent
		Implements IPlanRuleComponent
		Public Sub New(time As TimeSpan)
			Me.Time = time
		End Sub
		Public Property Time As TimeSpan
		Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean Implements IPlanRuleComponent.AppliesToPlan
			If plan Is Nothing Then Throw New ArgumentNullException(NameOf(plan))
			If Not plan.Until.HasValue Then Return False
			' Only the time of day is compared, not the date. A plan ending at 00:30 the next day
			' does not count as after 22:00.
			Return plan.Until.Value.TimeOfDay > Me.Time
		End Function
	End Structure
End Namespace
