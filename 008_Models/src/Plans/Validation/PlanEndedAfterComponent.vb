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
			' The end is compared with the time on the plan's start day, so a plan ending at 00:30
			' the next day counts as after 22:00. Without a start, the end's own day is used.
			Return plan.Until.Value > If(plan.From, plan.Until).Value.Date.Add(Me.Time)
		End Function
	End Structure
End Namespace
