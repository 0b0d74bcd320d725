Imports HumanResourcesEnums

Namespace Planning
	''' <summary>
	''' Represents a plan.
	''' </summary>
	Public Class Plan

		''' <summary>
		''' Identifies the plan; PlanOverlappingResult.PlanId and
		''' PlanOverlapDetails.OverlappingPlanId hold values of this kind.
		''' </summary>
		Public Property PlanId As Guid

		Public Property EmploymentId As Guid

		Public Property BookingDate As Date

		''' <summary>
		''' From and Until may be Nothing, so a plan can exist without a start or end time.
		''' </summary>
		Public Property From As Date?

		Public Property Until As Date?

		Public Property State As PlanStatus

		Public Property Break As Double

		Public Property Hours As Double

		Public Property BusinessId As Guid
		Public Property BusinessColor As Integer

		Public Property DepartmentId As Guid
		Public Property DepartmentColor As Integer

		Public Property WorkplaceId As Guid 'workplace id
		Public Property WorkplaceColor As Integer 'workplace color

		Public Property ActivityId As Guid
		Public Property ActivityColor As Integer

		Public Property HasAbsence As Boolean
		Public Property AbsenceShort As String
		''' <summary>
		''' Starts at -1, while the other colour properties start at 0.
		''' </summary>
		Public Property AbsenceColor As Integer = -1

	End Class


	''' <summary>
	'''     Represents a filter to filter plans by.
	''' </summary>
	Public Structure FilterParameter

		Public Property IntervalStart As Date

		Public Property IntervalEnd As Date

		''' <summary>
		'''     Gets or sets the selected Businesses to filter the planning by
		''' </summary>
		Public Property Businesses As IEnumerable(Of Guid)

		''' <summary>
		'''     Gets or sets the selected Departments to filter the planning by
		''' </summary>
		Public Property Departments As IEnumerable(Of Guid)

		''' <summary>
		''' FilterParameter is a structure, so a default instance leaves these collections Nothing
		''' rather than empty.
		''' </summary>
		Public Property EmploymentCategories As IEnumerable(Of MitarbeiterKategorie)

	End Structure
End Namespace
