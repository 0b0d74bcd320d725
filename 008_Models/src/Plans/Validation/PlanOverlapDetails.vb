' Overlap results: a PlanOverlappingResult names a plan, lists each overlapping plan with its
' overlap kind, and flags start or end overlaps.
Namespace Plans.Validation

	Public Structure PlanOverlapDetails

		Public Property OverlappingPlanId As Guid

		Public Property OverlappingType As OverlappingTypes

	End Structure

	Public Class PlanOverlappingResult

		Public Property PlanId As Guid

		Public Property Overlappings As IEnumerable(Of PlanOverlapDetails)

		Public Property IsEndOverlapping As Boolean

		Public Property IsStartOverlapping As Boolean

	End Class
End Namespace
