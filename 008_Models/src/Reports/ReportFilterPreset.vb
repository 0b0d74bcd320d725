' Holds a preset that tells the report view which reports to offer and which filter values to fill
' in. Each shared factory method builds a new instance, sets VisibleReports to one fixed set of
' reports, and copies only the filter values that set needs. Properties a factory does not set
' stay at their defaults: Nothing for the nullable ids, dates and sequences, and None for the two
' link types that have an initializer.
Imports HumanResourcesEnums

Namespace Reports
	Public Class ReportFilterPreset
		''' <summary>
		''' Written fully qualified because, inside Namespace Reports, the bare name Reports refers
		''' to the namespace and not to the enum.
		''' </summary>
		Public Property VisibleReports As IEnumerable(Of HumanResourcesEnums.Reports)
		Public Property StartDate As DateTime?
		Public Property EndDate As DateTime?
		Public Property BusinessIds As IEnumerable(Of Guid)
		Public Property DepartmentIds As IEnumerable(Of Guid)
		Public Property PlanStates As IEnumerable(Of PlanStatus)
		Public Property StampStates As IEnumerable(Of ZeitenStatusEinsatz)
		Public Property EmployeeCategories As IEnumerable(Of MitarbeiterKategorie)
		Public Property EmploymentStates As IEnumerable(Of Beschäftigungsstatus)
		Public Property ReservationId As Guid?
		Public Property EventId As Guid?
		Public Property TaskId As Guid?
		Public Property EmploymentId As Guid?
		Public Property MeetingId As Guid?
		Public Property WorktimeId As Guid?

		Public Property NoteLinkId As Guid?

		''' <summary>
		''' NoteLinkTyp and SimpleListLinkTyp mark "no link" with None, while DocumentLinkTyp and
		''' TreeListLinkTyp are nullable and mark it with Nothing, so checks for an unset link
		''' differ between the two pairs.
		''' </summary>
		Public Property NoteLinkTyp As NotizenLinkTypen = NotizenLinkTypen.None
		Public Property SimpleListLinkTyp As SimpleListItemLinkTypen = SimpleListItemLinkTypen.None
		Public Property SimpleListLinkId As Guid?
		Public Property DocumentLinkTyp As AnhangLinkTypen?
		Public Property DocumentLinkId As Guid?
		Public Property TreeListLinkTyp As TreeListLinkTyp?
		Public Property TreeListLinkId As Guid?

		''' <summary>
		''' Filters by worktime only, so StartDate and EndDate stay Nothing for this preset.
		''' </summary>
		Public Shared Function CreateEventCheckInPreset(worktimeId As Guid) As ReportFilterPreset
			Return New ReportFilterPreset() With
			{
				.VisibleReports = {HumanResourcesEnums.Reports.ZeitstempelAnwesenheitsListe},
				.WorktimeId = worktimeId
			}
		End Function
		''' <summary>
		''' The state sequences are stored as references, so later changes to the caller's
		''' collections are visible through the preset.
		''' </summary>
		Public Shared Function CreateMonthSummaryPreset(employmentId As Guid, intervalStart As DateTime, intervalEnd As DateTime, planStates As IEnumerable(Of PlanStatus), stampStates As IEnumerable(Of ZeitenStatusEinsatz)) As ReportFilterPreset
			Return New ReportFilterPreset() With
			{
				.VisibleReports = {HumanResourcesEnums.Reports.MonthWorktimeSummary},
				.EmploymentId = employmentId,
				.StartDate = intervalStart,
				.EndDate = intervalEnd,
				.PlanStates = planStates,
				.StampStates = stampStates
			}
		End Function
		''' <summary>
		''' The event's reports (details, agenda, functions, task list, task, locations) for its time, its
		''' businesses and departments and the selected task.
		''' </summary>
		Public Shared Function CreateEventReportFilterPreset(eventId As Guid, intervalStart As DateTime, intervalEnd As DateTime, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), taskId As Guid?) As ReportFilterPreset
			' A Nothing taskId leaves TaskId unset, so the six event reports get no selected task.
			Return New ReportFilterPreset() With
			{
				.VisibleReports = {HumanResourcesEnums.Reports.EventDetails, HumanResourcesEnums.Reports.EventAgenda, HumanResourcesEnums.Reports.EventFunctions, HumanResourcesEnums.Reports.EventTaskList, HumanResourcesEnums.Reports.EventTask, HumanResourcesEnums.Reports.EventLocations},
				.EventId = eventId,
				.StartDate = intervalStart,
				.EndDate = intervalEnd,
				.BusinessIds = businessIds,
				.DepartmentIds = departmentIds,
				.TaskId = taskId
			}
		End Function
		''' <summary>
		''' Both missings reports share the same employment and interval.
		''' </summary>
		Public Shared Function CreateEmploymentYearlyMissingsPreset(employmentId As Guid, intervalStart As DateTime, intervalEnd As DateTime) As ReportFilterPreset
			Return New ReportFilterPreset() With
			{
				.VisibleReports = {HumanResourcesEnums.Reports.YearlyMissingsSummary, HumanResourcesEnums.Reports.EmploymentOverviewMissingsList},
				.EmploymentId = employmentId,
				.StartDate = intervalStart,
				.EndDate = intervalEnd
			}
		End Function
	End Class
End Namespace
