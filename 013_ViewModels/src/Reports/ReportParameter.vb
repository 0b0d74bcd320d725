' Maps report option interfaces to ReportParameters values and supplies one resolver class that
' carries every report setting. GetParameters takes a resolver type, asks it for all the
' interfaces it implements and looks each one up in a shared table; interfaces without an entry
' add nothing. ProductionReportFilterResolver implements IReportFilterResolver, so passing its
' type yields the option of each mapped interface that IReportFilterResolver inherits. The class
' takes all settings in its constructor and returns them through read-only properties; its fields
' are assigned only there.
Imports Models.Reports

Namespace Reports
	''' <summary>
	''' Option for fields which are used in several filters
	''' </summary>
	Public Class ReportParameter

		''' <summary>
		''' Keys are the option interfaces and values the option each one stands for; one interface
		''' gives exactly one option. ICorrectionRowsResolver has an entry but is not among the
		''' interfaces IReportFilterResolver inherits, so a type that implements only
		''' IReportFilterResolver yields no CorrectionRows. Interfaces such as ISortResolver,
		''' ISelectedEventResolver or Tasks.ISimpleListLinkResolver have no entry and therefore
		''' never add an option.
		''' </summary>
		Private Shared _parameters As New Dictionary(Of Type, ReportParameters) From {
				{GetType(IBusinessAndDepartmentResolver), ReportParameters.BusinessAndDepartmentFilter},
				{GetType(Reports.Employeetimes.IDateFilterResolver), ReportParameters.DateFilter},
				{GetType(EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver), ReportParameters.EmployeeWeekplanFilterOption},
				{GetType(IEmploymentFilterResolver), ReportParameters.EmploymentFilter},
				{GetType(IPlanStatesResolver), ReportParameters.PlanStates},
				{GetType(IReportInfoResolver), ReportParameters.Infos},
				{GetType(ISelectedBusinessResolver), ReportParameters.SingleBusiness},
				{GetType(ISelectedEmploymentResolver), ReportParameters.SingleEmployment},
				{GetType(IShowBreakResolver), ReportParameters.ShowBreak},
				{GetType(IShowDeletedResolver), ReportParameters.ShowDeleted},
				{GetType(Dayplan.IShowEventSettings), ReportParameters.EventSettings},
				{GetType(IShowPlanShortsResolver), ReportParameters.PlanShorts},
				{GetType(DayTimes.IShowStamptimesSettingsResolver), ReportParameters.StamptimeSettings},
				{GetType(IShowUntilResolver), ReportParameters.ShowUntil},
				{GetType(IStampStatesResolver), ReportParameters.StampStates},
				{GetType(ITimeRangeResolver), ReportParameters.TimeRange},
				{GetType(ICorrectionRowsResolver), ReportParameters.CorrectionRows},
				{GetType(EmployeeWeekplan.IEmployeeWeekplanPlanReportTemplateResolver), ReportParameters.EmployeeWeekplanTemplate},
				{GetType(IGroupingResolver), ReportParameters.Grouping},
				{GetType(IDateAssignmentResolver), ReportParameters.DateAssignment},
				{GetType(IShowDayInfosResolver), ReportParameters.ShowDayInfos},
				{GetType(IShowNoteTextResolver), ReportParameters.ShowNoteText},
				{GetType(ISubreportResolver), ReportParameters.Subreports},
				{GetType(Common.INotesLinkResolver), ReportParameters.NoteListTyp},
				{GetType(ISelectItemsResolver), ReportParameters.SelectedItems},
				{GetType(IGroupByShiftsResolver), ReportParameters.GroupByShifts},
				{GetType(Employees.IFilterEmploymentPeriod), ReportParameters.FilterEmploymentPeriod},
				{GetType(IPageBreakeAfterBusinessHeaderGroupResolver), ReportParameters.PageBreaAfterBusinessHeaderGroup},
				{GetType(IShowHoursResolver), ReportParameters.ShowHours},
				{GetType(IShowPlanStateResolver), ReportParameters.ShowPlanState}
			}

		''' <summary>
		''' The result lists one value per mapped interface of the type, in the order
		''' Type.GetInterfaces returns them, which is not a fixed order. Example: a class
		''' implementing only IShowBreakResolver and ITimeRangeResolver yields ShowBreak and
		''' TimeRange; a class implementing only unmapped interfaces yields an empty list.
		''' </summary>
		Public Shared Function GetParameters(filterResolverType As Type) As IEnumerable(Of ReportParameters)
			' A missing type gives an empty sequence rather than an error, so callers can pass the
			' result straight to a loop.
			If filterResolverType Is Nothing Then
				Return {}
			Else
				' A fresh list per call, so callers may change the returned list without touching
				' the shared table.
				Dim result As New List(Of ReportParameters)
				Dim found As ReportParameters

				' GetInterfaces also returns interfaces reached through interface inheritance,
				' which is how the many interfaces behind IReportFilterResolver are found from a
				' single Implements clause. If the argument is itself an interface, only the
				' interfaces it inherits are returned, not the interface itself, so passing
				' GetType(IShowBreakResolver) gives no ShowBreak.
				For Each implementedInterface In filterResolverType.GetInterfaces
					' TryGetValue keeps unmapped interfaces, including IReportFilterResolver
					' itself and any from other libraries, from raising an exception.
					If _parameters.TryGetValue(implementedInterface, found) Then
						result.Add(found)
					End If
				Next

				' Each interface appears once in GetInterfaces, so no key is looked up twice.
				Return result
			End If
		End Function
	End Class

	''' <summary>
	''' An immutable bag of every report setting: each constructor argument goes into its own field
	''' and one read-only property returns it unchanged. Because it implements
	''' IReportFilterResolver, GetParameters on this type offers the full set of options the table
	''' and that interface share.
	''' </summary>
	Public Class ProductionReportFilterResolver
		Implements IReportFilterResolver

		''' <summary>
		''' Fields mirror the constructor arguments one to one; collection fields hold the
		''' references passed in, without a copy, so later changes to a passed list show through the
		''' matching property.
		''' </summary>
		Private _StartDate As Date
		Private _EndDate As Date
		Private _Companies As System.Collections.Generic.IEnumerable(Of System.Guid)
		Private _Businesses As System.Collections.Generic.IEnumerable(Of System.Guid)
		Private _Departments As System.Collections.Generic.IEnumerable(Of System.Guid)
		Private _StampStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz)
		Private _Version As String
		Private _Website As String
		Private _ProductName As String
		Private _EmployeeCategories As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie)
		Private _EmploymentStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus)
		Private _ShowDeleted As Boolean
		Private _BusinessId As System.Guid
		Private _PlanStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.PlanStatus)
		Private _Events As System.Collections.Generic.IEnumerable(Of System.Guid)
		Private _DisplayEvents As Boolean
		Private _DisplayPlans As Boolean
		Private _ShowBreak As Boolean
		Private _ShowStamptimes As Boolean
		Private _UseSelectedEmployment As Boolean
		Private _SelectedEmploymentId As System.Guid
		Private _DateFilter As HumanResourcesEnums.DateFilterTyp
		Private _DefaultApplicabilities As Boolean
		Private _PrintAssignments As Boolean
		Private _FromPlans As Boolean
		Private _OnlyFilterPlans As Boolean
		Private _ShowBusinessShort As Boolean
		Private _ShowWorkplaceShort As Boolean
		Private _ShowActivityShort As Boolean
		Private _ShowUntilTime As Boolean
		Private _EmployeeWeekplanTemplate As HumanResourcesEnums.EmployeeWeekplanPlanReportTemplate
		''' <summary>
		''' The four group fields are filled from the constructor's firstGroup to fourthGroup in
		''' this order: IntermediateGroup1, IntermediateGroup2, DetailHeader, DetailGroup.
		''' </summary>
		Private _IntermediateGroup1 As ReportGroup
		Private _IntermediateGroup2 As ReportGroup
		Private _DetailHeader As ReportGroup
		Private _DetailGroup As ReportGroup
		Private _FilterSpan As HumanResourcesEnums.FilterTimeSpans
		Private _FilterTimes As HumanResourcesEnums.FilterTimeSpanActualities
		''' <summary>
		''' The nullable Guid fields hold Nothing when the caller passes no selection; the
		''' properties return that Nothing as is.
		''' </summary>
		Private _ReservationId As Guid?
		Private _DateAssignment As HumanResourcesEnums.DateAssignmentTyp
		Private _ShowDayInfos As Boolean
		Private _EventId As Guid?
		Private _ShowNoteText As Boolean
		Private _Subreports As IEnumerable(Of HumanResourcesEnums.Subreport)
		Private _MeetingId As Guid?
		Private _NoteLinkId As Guid?
		Private _NoteLinkTyp As Nullable(Of HumanResourcesEnums.NotizenLinkTypen)
		Private _SimpleListLinkTyp As HumanResourcesEnums.SimpleListItemLinkTypen?
		Private _SimpleListLinkId As Guid?
		Private _NoteListTyp As Common.NoteListTyp
		Private _TaskId As Guid?
		Private _SelectedItems As IEnumerable(Of Object)
		Private _WorktimeId As Guid?
		Private _GroupByShifts As Boolean
		Private _FilterEmploymentPeriodOnDateFilter As Boolean
		Private _PageBreakAfterBusinessHeaderGroup As Boolean
		Private _ShowHours As Boolean
		Private _SortFieldCollection As ReportSortFieldCollection
		Private _NettoHours As Boolean
		Private _ShowPlanState As Boolean

		''' <summary>
		''' Arguments are positional and their order differs from the field order in places: taskId
		''' comes before subreports and MeetingId, simpleListLinkId before simpleListLinkTyp, and
		''' nettoHours before sortFieldCollection. Callers must follow this parameter list, since
		''' neighbouring Guid? and Boolean arguments swap without a compile error. Nothing is
		''' checked here; Nothing collections and any dates are stored as given.
		''' </summary>
		Public Sub New(startDate As Date, endDate As Date, companies As IEnumerable(Of Guid), Businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid),
					   stampStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz), version As String, website As String, productName As String,
					   employeeCategories As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie), employmentStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus),
					   showDeleted As Boolean, businessId As Guid, planStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.PlanStatus), events As System.Collections.Generic.IEnumerable(Of Guid),
					   displayEvents As Boolean, displayPlans As Boolean, showBreak As Boolean, showStamptimes As Boolean, useSelectedEmployment As Boolean,
					   selectedEmploymentId As Guid, dateFilter As HumanResourcesEnums.DateFilterTyp, defaultApplicabilities As Boolean, printAssignments As Boolean,
					   fromPlans As Boolean, onlyFilterPlans As Boolean, showBusinessShort As Boolean, showWorkplaceShort As Boolean, showActivityShort As Boolean, showUntilTime As Boolean, employeeWeekplanPlanReportTemplate As HumanResourcesEnums.EmployeeWeekplanPlanReportTemplate,
					   firstGroup As ReportGroup, secondGroup As ReportGroup, thirdGroup As ReportGroup, fourthGroup As ReportGroup, filterSpan As HumanResourcesEnums.FilterTimeSpans,
					   filterTimes As HumanResourcesEnums.FilterTimeSpanActualities, reservationId As Guid?, dateAssignment As HumanResourcesEnums.DateAssignmentTyp, showDayinfos As Boolean, eventId As Guid?, showNoteText As Boolean,
					   taskId As System.Nullable(Of Guid), subreports As IEnumerable(Of HumanResourcesEnums.Subreport), MeetingId As System.Nullable(Of Guid), noteLinkId As System.Nullable(Of Guid), noteLinkType As Nullable(Of HumanResourcesEnums.NotizenLinkTypen),
					   noteListTyp As Common.NoteListTyp, simpleListLinkId As Guid?, simpleListLinkTyp As HumanResourcesEnums.SimpleListItemLinkTypen?, selectedItems As IEnumerable(Of Object), worktimeId As Guid?, groupByShifts As Boolean, filterEmploymentPeriod As Boolean, pageBreakAfterBusinessHeaderGroup As Boolean,
					   showHours As Boolean, nettoHours As Boolean, sortFieldCollection As ReportSortFieldCollection, showPlanState As Boolean)

			' StartDate and EndDate are stored without checking that the start lies before the
			' end.
			_StartDate = startDate
			_EndDate = endDate
			_Companies = companies
			_Businesses = Businesses
			_Departments = departments
			_StampStates = stampStates
			_Version = version
			_Website = website
			_ProductName = productName
			_EmployeeCategories = employeeCategories
			_EmploymentStates = employmentStates
			_ShowDeleted = showDeleted
			_BusinessId = businessId
			_PlanStates = planStates
			_Events = events
			_DisplayEvents = displayEvents
			_DisplayPlans = displayPlans
			_ShowBreak = showBreak
			_ShowStamptimes = showStamptimes
			_UseSelectedEmployment = useSelectedEmployment
			_SelectedEmploymentId = selectedEmploymentId
			_DateFilter = dateFilter
			_DefaultApplicabilities = defaultApplicabilities
			_PrintAssignments = printAssignments
			_FromPlans = fromPlans
			_OnlyFilterPlans = onlyFilterPlans
			_ShowBusinessShort = showBusinessShort
			_ShowWorkplaceShort = showWorkplaceShort
			_ShowActivityShort = showActivityShort
			_ShowUntilTime = showUntilTime
			_EmployeeWeekplanTemplate = employeeWeekplanPlanReportTemplate
			' Grouping levels keep the positional order of the four group arguments; reordering
			' these lines would change which group a report prints at which level.
			_IntermediateGroup1 = firstGroup
			_IntermediateGroup2 = secondGroup
			_DetailHeader = thirdGroup
			_DetailGroup = fourthGroup
			_FilterSpan = filterSpan
			_FilterTimes = filterTimes
			_ReservationId = reservationId
			_DateAssignment = dateAssignment
			_ShowDayInfos = showDayinfos
			_EventId = eventId
			_ShowNoteText = showNoteText
			_Subreports = subreports
			_MeetingId = MeetingId
			_NoteLinkId = noteLinkId
			' noteLinkType is stored in _NoteLinkTyp and returned by NoteLinkTyp.
			_NoteLinkTyp = noteLinkType
			_SimpleListLinkTyp = simpleListLinkTyp
			_SimpleListLinkId = simpleListLinkId
			_NoteListTyp = noteListTyp
			_TaskId = taskId
			_SelectedItems = selectedItems
			_WorktimeId = worktimeId
			_GroupByShifts = groupByShifts
			' The argument filterEmploymentPeriod lands in the field backing
			' FilterEmploymentPeriodOnDateFilter.
			_FilterEmploymentPeriodOnDateFilter = filterEmploymentPeriod
			_PageBreakAfterBusinessHeaderGroup = pageBreakAfterBusinessHeaderGroup
			_ShowHours = showHours
			' nettoHours belongs to IShowHoursResolver together with ShowHours, so both travel
			' under the ShowHours option.
			_NettoHours = nettoHours
			_SortFieldCollection = sortFieldCollection
			_ShowPlanState = showPlanState
		End Sub


		''' <summary>
		''' StartDate and EndDate are reached through IReportFilterResolver here, not through one of
		''' the mapped interfaces, so they add no option of their own to GetParameters.
		''' </summary>
		Public ReadOnly Property StartDate As Date Implements IReportFilterResolver.StartDate
			Get
				Return Me._StartDate
			End Get
		End Property

		Public ReadOnly Property EndDate As Date Implements IReportFilterResolver.EndDate
			Get
				Return Me._EndDate
			End Get
		End Property

		''' <summary>
		''' Companies, Businesses and Departments together make up IBusinessAndDepartmentResolver,
		''' which the table maps to BusinessAndDepartmentFilter.
		''' </summary>
		Public ReadOnly Property Companies As System.Collections.Generic.IEnumerable(Of System.Guid) Implements IBusinessAndDepartmentResolver.Companies
			Get
				Return Me._Companies
			End Get
		End Property

		Public ReadOnly Property Businesses As System.Collections.Generic.IEnumerable(Of System.Guid) Implements IBusinessAndDepartmentResolver.Businesses
			Get
				Return Me._Businesses
			End Get
		End Property

		Public ReadOnly Property Departments As System.Collections.Generic.IEnumerable(Of System.Guid) Implements IBusinessAndDepartmentResolver.Departments
			Get
				Return Me._Departments
			End Get
		End Property

		''' <summary>
		''' Part of IStampStatesResolver, mapped to the StampStates option.
		''' </summary>
		Public ReadOnly Property StampStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz) Implements IStampStatesResolver.StampStates
			Get
				Return Me._StampStates
			End Get
		End Property

		''' <summary>
		''' Version, Website and ProductName form IReportInfoResolver, mapped to the Infos option.
		''' </summary>
		Public ReadOnly Property Version As String Implements IReportInfoResolver.Version
			Get
				Return Me._Version
			End Get
		End Property

		Public ReadOnly Property Website As String Implements IReportInfoResolver.Website
			Get
				Return Me._Website
			End Get
		End Property

		Public ReadOnly Property ProductName As String Implements IReportInfoResolver.ProductName
			Get
				Return Me._ProductName
			End Get
		End Property

		''' <summary>
		''' EmployeeCategories and EmploymentStates form IEmploymentFilterResolver, mapped to
		''' EmploymentFilter.
		''' </summary>
		Public ReadOnly Property EmployeeCategories As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie) Implements IEmploymentFilterResolver.EmployeeCategories
			Get
				Return Me._EmployeeCategories
			End Get
		End Property

		Public ReadOnly Property EmploymentStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus) Implements IEmploymentFilterResolver.EmploymentStates
			Get
				Return Me._EmploymentStates
			End Get
		End Property

		''' <summary>
		''' The only member of IShowDeletedResolver, mapped to ShowDeleted.
		''' </summary>
		Public ReadOnly Property ShowDeleted As Boolean Implements IShowDeletedResolver.ShowDeleted
			Get
				Return Me._ShowDeleted
			End Get
		End Property

		''' <summary>
		''' Belongs to ISelectedBusinessResolver, mapped to SingleBusiness.
		''' </summary>
		Public ReadOnly Property BusinessId As System.Guid Implements ISelectedBusinessResolver.BusinessId
			Get
				Return Me._BusinessId
			End Get
		End Property

		''' <summary>
		''' Belongs to IPlanStatesResolver, mapped to PlanStates.
		''' </summary>
		Public ReadOnly Property PlanStates As System.Collections.Generic.IEnumerable(Of HumanResourcesEnums.PlanStatus) Implements IPlanStatesResolver.PlanStates
			Get
				Return Me._PlanStates
			End Get
		End Property

		''' <summary>
		''' Events and DisplayEvents, with DisplayPlans, make up Dayplan.IShowEventSettings, mapped
		''' to EventSettings.
		''' </summary>
		Public ReadOnly Property Events As System.Collections.Generic.IEnumerable(Of System.Guid) Implements ViewModels.Reports.Dayplan.IShowEventSettings.Events
			Get
				Return Me._Events
			End Get
		End Property

		Public ReadOnly Property DisplayEvents As Boolean Implements ViewModels.Reports.Dayplan.IShowEventSettings.DisplayEvents
			Get
				Return Me._DisplayEvents
			End Get
		End Property

		''' <summary>
		''' DisplayPlans belongs to IShowEventSettings and maps to the EventSettings option, not
		''' to PlanStates.
		''' </summary>
		Public ReadOnly Property DisplayPlans As Boolean Implements Dayplan.IShowEventSettings.DisplayPlans
			Get
				Return Me._DisplayPlans
			End Get
		End Property

		Public ReadOnly Property ShowBreak As Boolean Implements IShowBreakResolver.ShowBreak
			Get
				Return Me._ShowBreak
			End Get
		End Property

		''' <summary>
		''' Belongs to DayTimes.IShowStamptimesSettingsResolver, mapped to StamptimeSettings.
		''' </summary>
		Public ReadOnly Property ShowStamptimes As Boolean Implements ViewModels.Reports.DayTimes.IShowStamptimesSettingsResolver.ShowStamptimes
			Get
				Return Me._ShowStamptimes
			End Get
		End Property

		''' <summary>
		''' UseSelectedEmployment and SelectedEmploymentId form ISelectedEmploymentResolver, mapped
		''' to SingleEmployment.
		''' </summary>
		Public ReadOnly Property UseSelectedEmployment As Boolean Implements ISelectedEmploymentResolver.UseSelectedEmployment
			Get
				Return Me._UseSelectedEmployment
			End Get
		End Property

		''' <summary>
		''' It only narrows to one employment together with UseSelectedEmployment.
		''' </summary>
		Public ReadOnly Property SelectedEmploymentId As System.Guid Implements ISelectedEmploymentResolver.SelectedEmploymentId
			Get
				Return Me._SelectedEmploymentId
			End Get
		End Property

		''' <summary>
		''' Belongs to Employeetimes.IDateFilterResolver, mapped to DateFilter.
		''' </summary>
		Public ReadOnly Property DateFilter As HumanResourcesEnums.DateFilterTyp Implements ViewModels.Reports.Employeetimes.IDateFilterResolver.DateFilter
			Get
				Return Me._DateFilter
			End Get
		End Property

		''' <summary>
		''' DefaultApplicabilities, PrintAssignments, FromPlans and OnlyFilterPlans form
		''' EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver, mapped to
		''' EmployeeWeekplanFilterOption.
		''' </summary>
		Public ReadOnly Property DefaultApplicabilities As Boolean Implements EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver.DefaultApplicabilities
			Get
				Return Me._DefaultApplicabilities
			End Get
		End Property

		Public ReadOnly Property PrintAssignments As Boolean Implements EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver.PrintAssignments
			Get
				Return Me._PrintAssignments
			End Get
		End Property

		Public ReadOnly Property FromPlans As Boolean Implements EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver.FromPlans
			Get
				Return Me._FromPlans
			End Get
		End Property

		Public ReadOnly Property OnlyFilterPlans As Boolean Implements EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver.OnlyFilterPlans
			Get
				Return Me._OnlyFilterPlans
			End Get
		End Property

		''' <summary>
		''' The three short flags for business, workplace and activity form IShowPlanShortsResolver,
		''' mapped to PlanShorts.
		''' </summary>
		Public ReadOnly Property ShowBusinessShort As Boolean Implements IShowPlanShortsResolver.ShowBusinessShort
			Get
				Return Me._ShowBusinessShort
			End Get
		End Property

		Public ReadOnly Property ShowWorkplaceShort As Boolean Implements IShowPlanShortsResolver.ShowWorkplaceShort
			Get
				Return Me._ShowWorkplaceShort
			End Get
		End Property

		Public ReadOnly Property ShowActivityShort As Boolean Implements IShowPlanShortsResolver.ShowActivityShort
			Get
				Return Me._ShowActivityShort
			End Get
		End Property

		''' <summary>
		''' Belongs to IShowUntilResolver, mapped to ShowUntil.
		''' </summary>
		Public ReadOnly Property ShowUntilTime As Boolean Implements IShowUntilResolver.ShowUntilTime
			Get
				Return Me._ShowUntilTime
			End Get
		End Property

		''' <summary>
		''' Belongs to EmployeeWeekplan.IEmployeeWeekplanPlanReportTemplateResolver, mapped to
		''' EmployeeWeekplanTemplate.
		''' </summary>
		Public ReadOnly Property EmployeeWeekplanTemplate As HumanResourcesEnums.EmployeeWeekplanPlanReportTemplate Implements EmployeeWeekplan.IEmployeeWeekplanPlanReportTemplateResolver.EmployeeWeekplanTemplate
			Get
				Return Me._EmployeeWeekplanTemplate
			End Get
		End Property

		''' <summary>
		''' The four group properties form IGroupingResolver, mapped to Grouping; each returns the
		''' group passed at the matching constructor position.
		''' </summary>
		Public ReadOnly Property IntermediateGroup1 As ReportGroup Implements IGroupingResolver.IntermediateGroup1
			Get
				Return Me._IntermediateGroup1
			End Get
		End Property

		Public ReadOnly Property IntermediateGroup2 As ReportGroup Implements IGroupingResolver.IntermediateGroup2
			Get
				Return Me._IntermediateGroup2
			End Get
		End Property

		Public ReadOnly Property DetailHeader As ReportGroup Implements IGroupingResolver.DetailHeader
			Get
				Return Me._DetailHeader
			End Get
		End Property

		Public ReadOnly Property DetailGroup As ReportGroup Implements IGroupingResolver.DetailGroup
			Get
				Return Me._DetailGroup
			End Get
		End Property

		''' <summary>
		''' FilterSpan and FilterTimes come from ITimeRangeResolver, mapped to TimeRange.
		''' </summary>
		Public ReadOnly Property FilterSpan As HumanResourcesEnums.FilterTimeSpans Implements ITimeRangeResolver.FilterSpan
			Get
				Return Me._FilterSpan
			End Get
		End Property

		Public ReadOnly Property FilterTimes As HumanResourcesEnums.FilterTimeSpanActualities Implements ITimeRangeResolver.FilterTimes
			Get
				Return Me._FilterTimes
			End Get
		End Property

		''' <summary>
		''' Reservations.ISelectReservationResolver has no entry in the table, so this value is
		''' carried but adds no option.
		''' </summary>
		Public ReadOnly Property ReservationId As Guid? Implements Reservations.ISelectReservationResolver.ReservationId
			Get
				Return Me._ReservationId
			End Get
		End Property

		''' <summary>
		''' Belongs to IDateAssignmentResolver, mapped to DateAssignment.
		''' </summary>
		Public ReadOnly Property DateAssignment As HumanResourcesEnums.DateAssignmentTyp Implements IDateAssignmentResolver.DateAssignment
			Get
				Return Me._DateAssignment
			End Get
		End Property

		''' <summary>
		''' Belongs to IShowDayInfosResolver, mapped to ShowDayInfos.
		''' </summary>
		Public ReadOnly Property ShowDayInfos As Boolean Implements Reports.IShowDayInfosResolver.ShowDayInfos
			Get
				Return Me._ShowDayInfos
			End Get
		End Property

		''' <summary>
		''' ISelectedEventResolver has no table entry; the event id is carried without an option.
		''' </summary>
		Public ReadOnly Property EventId As Guid? Implements ISelectedEventResolver.EventId
			Get
				Return Me._EventId
			End Get
		End Property

		''' <summary>
		''' Belongs to IShowNoteTextResolver, mapped to ShowNoteText.
		''' </summary>
		Public ReadOnly Property ShowNoteText As Boolean Implements IShowNoteTextResolver.ShowNoteText
			Get
				Return Me._ShowNoteText
			End Get
		End Property

		''' <summary>
		''' Belongs to ISubreportResolver, mapped to Subreports.
		''' </summary>
		Public ReadOnly Property Subreports As IEnumerable(Of HumanResourcesEnums.Subreport) Implements ISubreportResolver.Subreports
			Get
				Return Me._Subreports
			End Get
		End Property

		''' <summary>
		''' ISelectedMeetingResolver has no table entry, so the meeting id adds no option.
		''' </summary>
		Public ReadOnly Property MeetingId As Guid? Implements ISelectedMeetingResolver.MeetingId
			Get
				Return Me._MeetingId
			End Get
		End Property

		''' <summary>
		''' NoteLinkId, NoteLinkTyp and NoteListTyp form Common.INotesLinkResolver, which the table
		''' maps to the NoteListTyp option.
		''' </summary>
		Public ReadOnly Property NoteLinkId As Guid? Implements Common.INotesLinkResolver.NoteLinkId
			Get
				Return Me._NoteLinkId
			End Get
		End Property

		Public ReadOnly Property NoteLinkTyp As Nullable(Of HumanResourcesEnums.NotizenLinkTypen) Implements Common.INotesLinkResolver.NoteLinkTyp
			Get
				Return Me._NoteLinkTyp
			End Get
		End Property

		''' <summary>
		''' SimpleListLinkTyp and SimpleListLinkId form Tasks.ISimpleListLinkResolver, which has no
		''' table entry.
		''' </summary>
		Public ReadOnly Property SimpleListLinkTyp As HumanResourcesEnums.SimpleListItemLinkTypen? Implements Tasks.ISimpleListLinkResolver.SimpleListLinkTyp
			Get
				Return Me._SimpleListLinkTyp
			End Get
		End Property

		Public ReadOnly Property SimpleListLinkId As Guid? Implements Tasks.ISimpleListLinkResolver.SimpleListLinkId
			Get
				Return Me._SimpleListLinkId
			End Get
		End Property

		Public ReadOnly Property NoteListTyp As Common.NoteListTyp Implements Common.INotesLinkResolver.NoteListTyp
			Get
				Return Me._NoteListTyp
			End Get
		End Property

		''' <summary>
		''' ISelectedTaskResolver has no table entry; the task id is carried without an option.
		''' </summary>
		Public ReadOnly Property TaskId As Guid? Implements ISelectedTaskResolver.TaskId
			Get
				Return Me._TaskId
			End Get
		End Property

		''' <summary>
		''' Belongs to ISelectItemsResolver, mapped to SelectedItems; the items are typed as Object
		''' and returned as passed.
		''' </summary>
		Public ReadOnly Property SelectedItems As IEnumerable(Of Object) Implements ISelectItemsResolver.SelectedItems
			Get
				Return Me._SelectedItems
			End Get
		End Property

		''' <summary>
		''' ISelectedWorktimeResolver has no table entry, so the worktime id adds no option.
		''' </summary>
		Public ReadOnly Property WorktimeId As Guid? Implements ISelectedWorktimeResolver.WorktimeId
			Get
				Return Me._WorktimeId
			End Get
		End Property

		''' <summary>
		''' Belongs to IGroupByShiftsResolver, mapped to GroupByShifts.
		''' </summary>
		Public ReadOnly Property GroupByShifts As Boolean Implements IGroupByShiftsResolver.GroupByShifts
			Get
				Return Me._GroupByShifts
			End Get
		End Property

		''' <summary>
		''' Belongs to Employees.IFilterEmploymentPeriod, mapped to FilterEmploymentPeriod.
		''' </summary>
		Public ReadOnly Property FilterEmploymentPeriodOnDateFilter As Boolean Implements Employees.IFilterEmploymentPeriod.FilterEmploymentPeriodOnDateFilter
			Get
				Return Me._FilterEmploymentPeriodOnDateFilter
			End Get
		End Property

		''' <summary>
		''' Belongs to IPageBreakeAfterBusinessHeaderGroupResolver, mapped to
		''' PageBreaAfterBusinessHeaderGroup.
		''' </summary>
		Public ReadOnly Property PageBreakAfterBusinessHeaderGroup As Boolean Implements IPageBreakeAfterBusinessHeaderGroupResolver.PageBreakAfterBusinessHeaderGroup
			Get
				Return Me._PageBreakAfterBusinessHeaderGroup
			End Get
		End Property

		''' <summary>
		''' ShowHours and NettoHours both implement IShowHoursResolver, so the single ShowHours
		''' option covers the pair.
		''' </summary>
		Public ReadOnly Property ShowHours As Boolean Implements IShowHoursResolver.ShowHours
			Get
				Return Me._ShowHours
			End Get
		End Property

		''' <summary>
		''' ISortResolver has no table entry; the sort fields travel with the settings but add no
		''' option.
		''' </summary>
		Public ReadOnly Property SortFieldCollection As ReportSortFieldCollection Implements ISortResolver.SortFieldCollection
			Get
				Return Me._SortFieldCollection
			End Get
		End Property

		Public ReadOnly Property NettoHours As Boolean Implements IShowHoursResolver.NettoHours
			Get
				Return Me._NettoHours
			End Get
		End Property

		''' <summary>
		''' Belongs to IShowPlanStateResolver, mapped to ShowPlanState.
		''' </summary>
		Public ReadOnly Property ShowPlanState As Boolean Implements IShowPlanStateResolver.ShowPlanState
			Get
				Return Me._ShowPlanState
			End Get
		End Property
	End Class
End Namespace
